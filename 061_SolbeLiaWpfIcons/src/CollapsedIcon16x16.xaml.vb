Public Partial Class CollapsedIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
