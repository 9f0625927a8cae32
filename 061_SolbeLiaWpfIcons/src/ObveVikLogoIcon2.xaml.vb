Partial Public Class ObveVikLogoIcon2
    Public Sub New()
        'This call is required by the designer.
        Me.InitializeComponent()

    End Sub

End Class
