' The constructor's InitializeComponent call loads the paired XAML markup, so each new instance
' gets its declared visual tree.
Partial Public Class CheckBoxIcon

Public Sub New()
    InitializeComponent()
End Sub

End Class
