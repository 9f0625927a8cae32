Partial Public Class ParameterLinkIcon
    Public Sub New()
        'This call is required by the designer.
        Me.InitializeComponent()

    End Sub

End Class
