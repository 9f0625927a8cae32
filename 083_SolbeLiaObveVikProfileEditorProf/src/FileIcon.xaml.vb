' The constructor only calls InitializeComponent, so everything this element shows comes from its
' paired XAML file.
Partial Public Class FileIcon

Public Sub New()
    InitializeComponent()
End Sub

End Class
