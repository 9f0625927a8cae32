' Partial class that adds no logic beyond loading its XAML-defined content.
Public Partial Class ExcelWorkbookIcon24x24

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
