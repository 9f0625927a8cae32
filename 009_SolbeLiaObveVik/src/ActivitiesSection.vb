' Abstract profile section, built empty or from existing XML, that creates its own Activities
' element in the profile schema namespace.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
Public MustInherit Class ActivitiesSection
  Inherits BuiltinProfileSection

  Friend Sub New()
      MyBase.New()
  End Sub

  Friend Sub New(e As XElement)
      MyBase.New(e)
  End Sub

  ''' <inheritdoc />
  Protected Overrides Function CreateElement() As XElement

    Dim e = New XElement(XName.Get("Activities", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"))
    ' Declares the cw prefix for that namespace so serialized output writes elements with it.
    e.Add(New XAttribute(XName.Get("cw", "http://www.w3.org/2000/xmlns/"), XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")))
    Return e

  End Function

End Class
End Namespace
