Partial Public Class UIIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The ProfileIcons.png image is shifted up one unit on the Y axis.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
