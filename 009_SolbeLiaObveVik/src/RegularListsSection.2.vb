' Turns legacy profile data, in which List elements sat directly under a profile component, into a
' "Regular lists" section whose children are RegularListSection items. It also builds an empty
' ProfileDataSource element for new sections. Legacy parsing detaches the element, hands its List
' children to the shared parser, clears the root lists' Base64 data, then runs the base parse.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

  Public Class RegularListsSection
    Inherits BuiltinProfileSection

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Friend Sub New()
      MyBase.New()

    End Sub

    Protected Overrides Sub ParseLegacyData()

      Dim ns As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"

      'ProfileComponent Version="6.0" Type="XmlResource"
      '  Custom Key="SolbeLia.ObveVik.Model"
      '  List Name="Drywall List"

      'becomes

      'Lists
      '     Regular lists
      '       List Name="Drywall List"

      Dim xListElement As XName = ns.GetName("List")

      ' XElement.Remove throws when the element has no parent, hence the guard.
      If Element.Parent IsNot Nothing Then
        Element.Remove()
      End If

      Me.ParseLegacyData(Of RegularListSection)(Me.Element.Elements(xListElement), "Regular lists", Nothing)
      RootSection.Lists.ClearBase64Data()

      MyBase.ParseLegacyData()

    End Sub

    Protected Overrides Function CreateElement() As XElement

      Dim ns As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"

      Dim xName As XName = ns.GetName("ProfileDataSource")
      Dim xCwNamespace As XName = XNamespace.Xmlns.GetName("cw")
      Return New XElement(xName,
                          New XAttribute(xCwNamespace, ns)
                          )


    End Function


  End Class
End Namespace
