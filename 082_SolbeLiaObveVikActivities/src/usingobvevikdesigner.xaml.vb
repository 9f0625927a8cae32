''' <summary>
''' UsingObveVikDesigner.xaml completes this class through its x:Class attribute.
''' </summary>
Public Class UsingObveVikDesigner
End Class
