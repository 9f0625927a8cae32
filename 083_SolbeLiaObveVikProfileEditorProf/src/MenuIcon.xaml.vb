' Partial class whose constructor loads its XAML-defined content through InitializeComponent; its
' behaviour comes from that markup.
Partial Public Class MenuIcon

Public Sub New()
    InitializeComponent()
End Sub

End Class
