Public Partial Class Wizard

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
