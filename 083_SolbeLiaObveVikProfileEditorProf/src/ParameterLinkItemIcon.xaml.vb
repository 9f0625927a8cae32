Partial Public Class ParameterLinkItemIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Unlike most icons here, this one uses its own image file rather than ProfileIcons.png.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
