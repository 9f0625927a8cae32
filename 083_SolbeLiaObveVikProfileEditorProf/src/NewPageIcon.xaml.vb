' Constructing this class runs InitializeComponent, connecting the instance to the visual content
' declared in its XAML.
Partial Public Class NewPageIcon

Public Sub New()
    InitializeComponent()
End Sub

End Class
