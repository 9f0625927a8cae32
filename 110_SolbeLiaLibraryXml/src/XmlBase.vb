''' <summary>
''' Base of classes kept as XML, such as the PDM add-in manifest.
''' </summary>
Public Class XmlBase

End Class
