Public Partial Class AssemblyIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
