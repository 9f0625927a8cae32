' Partial class with no state, only loading its XAML markup on construction.
Public Partial Class InsertToEndIcon

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
