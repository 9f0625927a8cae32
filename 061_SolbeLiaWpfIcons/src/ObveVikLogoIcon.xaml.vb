Partial Public Class ObveVikLogoIcon
    Public Sub New()
        'This call is required by the designer.
        Me.InitializeComponent()

    End Sub

End Class
