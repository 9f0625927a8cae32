' Partial class whose constructor instantiates the content described by its XAML file.
Public Partial Class GlobeIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
