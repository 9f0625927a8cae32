Partial Public Class ParameterLinkDefIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The 64x16 image has a zero offset inside a white 16x16 control.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
