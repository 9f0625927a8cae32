' Code-behind whose constructor runs InitializeComponent, so the content declared in the paired
' XAML is loaded on construction.
Partial Public Class AutoFillIcon

Public Sub New()
    InitializeComponent()
End Sub

End Class
