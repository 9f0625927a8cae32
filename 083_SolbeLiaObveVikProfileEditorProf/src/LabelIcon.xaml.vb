Partial Public Class LabelIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The 32x32 control draws only a 16x16 image over a white background.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
