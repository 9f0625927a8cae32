Public Partial Class PartIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
