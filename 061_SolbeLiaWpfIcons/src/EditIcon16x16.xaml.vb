' Partial class; the constructor just builds the visual tree from the matching XAML.
Public Partial Class EditIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
