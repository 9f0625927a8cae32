Imports <xmlns:cw="http://www.solbelia.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  ''' <summary>
  ''' Built-in container stored as cw:TableItemReferences. Legacy children named
  ''' TableItemReferenceDefinitionSection are converted into TableItemReferenceDefinitionSection
  ''' instances.
  ''' </summary>
  Public Class TableItemReferencesSection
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
      Dim elementName As XName = GetXmlNamespace(cw).GetName("TableItemReferenceDefinitionSection")
      ' The check is needed because Remove throws on an element without a parent.
      If Me.Element.Parent IsNot Nothing Then
        Me.Element.Remove()
      End If
      ParseLegacyData(Of TableItemReferenceDefinitionSection)(Me.Element.Elements(elementName), "Table item references", Nothing)
      ' The base conversion follows the child conversion.
      MyBase.ParseLegacyData()
    End Sub


    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
      Dim e As XElement = <cw:TableItemReferences/>
      Return e
    End Function

  End Class
End Namespace
