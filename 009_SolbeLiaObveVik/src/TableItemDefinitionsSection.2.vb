Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  ''' <summary>
  ''' Built-in container stored as cw:TableItems. Legacy children named TableItemDefinitionSection
  ''' are converted into TableItemDefinitionSection instances.
  ''' </summary>
  Public Class TableItemDefinitionsSection
    Inherits BuiltinProfileSection

    Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the class
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Notifies derived classes to convert any data from legacy versions of the profile
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ParseLegacyData()
      Dim elementName As XName = GetXmlNamespace(cw).GetName("TableItemDefinitionSection")
      ' Remove throws for a parentless element, so the element is detached only when a parent
      ' exists.
      If Me.Element.Parent IsNot Nothing Then
        Me.Element.Remove()
      End If
      ParseLegacyData(Of TableItemDefinitionSection)(Me.Element.Elements(elementName), "Table Item Definitions", Nothing)
      ' The base conversion runs after the child definitions.
      MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
      Dim e As XElement = <cw:TableItems/>
      Return e
    End Function

  End Class
End Namespace
