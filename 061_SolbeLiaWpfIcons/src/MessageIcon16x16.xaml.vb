' Partial class whose sole behaviour is loading its XAML-defined visual content.
Public Partial Class MessageIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
