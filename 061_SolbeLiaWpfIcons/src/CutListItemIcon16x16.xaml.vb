Public Partial Class CutListItemIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
