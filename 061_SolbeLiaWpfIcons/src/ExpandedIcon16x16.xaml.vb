Public Partial Class ExpandedIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
