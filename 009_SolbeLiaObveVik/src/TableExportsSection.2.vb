' TableExportsSection is a builtin profile section whose new instances create an empty cw:Exports
' element; unlike the table sections, it keeps the base legacy parsing.
Imports SolbeLia.Library.Xml
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
  Public Class TableExportsSection
    Inherits BuiltinProfileSection

#Region "Constructors"

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Friend Sub New()
      MyBase.New()
    End Sub

#End Region

#Region "Protected Overrides"

    Protected Overrides Function CreateElement() As XElement
      Return <cw:Exports/>
    End Function

#End Region


  End Class



End Namespace
