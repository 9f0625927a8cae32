' Partial class whose constructor calls InitializeComponent to build its XAML-declared visual
' content before the instance is used.
Partial Public Class ButtonIcon

Public Sub New()
    InitializeComponent()
End Sub

End Class
