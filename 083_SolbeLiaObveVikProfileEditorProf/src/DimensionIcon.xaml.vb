' Code-behind pairing with XAML markup; constructing it runs InitializeComponent, which loads the
' declared content into the instance.
Partial Public Class DimensionIcon

Public Sub New()
    InitializeComponent()
End Sub

End Class
