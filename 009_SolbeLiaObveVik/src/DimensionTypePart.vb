' Abstract part that subclasses must render as an XElement, complete or without values; its
' constructors do nothing.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
Public MustInherit Class DimensionTypePart
    Public MustOverride Function ToXml() As XElement
    Friend MustOverride Function ToXmlWithoutValues() As XElement
    Public Sub New()
    End Sub
    Public Sub New(e As XElement)
    End Sub
End Class
End Namespace
