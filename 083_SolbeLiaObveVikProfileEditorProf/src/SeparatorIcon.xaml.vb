Partial Public Class SeparatorIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' A white 32x32 control holds a 16x16 image offset 1 unit down.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
