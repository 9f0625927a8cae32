' Defines a table item definition variant for item references. It holds one activity reference,
' tagged "CreateItemReference" and placed in the Deprecated category, stored by name in the base
' property store. CreateElement supplies a TableItemReferenceDefinition element with a new Guid Id
' for new sections.
Namespace SolbeLia.ObveVik

  Public Class TableItemReferenceDefinitionSection
    Inherits TableItemDefinitionSectionBase

    Public Sub New (parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New (parent, serializedSection)
    End Sub

    Friend Sub New (e As XElement)
      MyBase.New (e)
    End Sub

    Public Sub New ()
    End Sub

    <IsActivityReference("CreateItemReference")>
    <PropertyCategory("Deprecated")>
    Public Property CreateItemReferenceActivity As ActivitySection
      Get
        Return Me.TypedProperty(Of ActivitySection)("CreateItemReferenceActivity").TypedValue
      End Get
      Set (value As ActivitySection)
        Me.TypedProperty(Of ActivitySection)("CreateItemReferenceActivity").TypedValue = value
      End Set
    End Property

    Protected Overrides Function CreateElement() As XElement
      Dim ns As System.Xml.Linq.XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
      Dim e As XElement = New XElement(ns + "TableItemReferenceDefinition")
      ' The Guid is passed as the attribute value itself, and XAttribute stores its text form.
      e.Add(New XAttribute(XNamespace.None + "Id", Guid.NewGuid))
      e.Add(New XAttribute(XNamespace.Xmlns + "cw", ns))
      Return e
    End Function

  End Class

End Namespace
