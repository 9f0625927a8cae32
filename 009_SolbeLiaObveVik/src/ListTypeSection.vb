' Abstract built-in profile section whose IsBuiltinSection always returns True; it is built either
' from an XElement passed to the base or with no arguments.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
Public MustInherit Class ListTypeSection
  Inherits BuiltinProfileSection

  Protected Sub New(ByVal e As XElement)
    MyBase.New(e)
  End Sub

  Friend Sub New()
  End Sub

  Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
    Get
      Return True
    End Get
  End Property
End Class
End Namespace
