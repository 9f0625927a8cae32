' Abstract connection action step section that adds one setting, ExistingFileAction, kept in the
' typed property store under the key "ExistingFileAction". Its constructors only pass through to
' the base: from a parent and serialized section, from an XML element, or empty.
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Common

Namespace SolbeLia.ObveVik
  Public MustInherit Class ConnectionDocumentActionStepSection
    Inherits ConnectionActionStepSection

#Region "Construction"

    Protected Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Protected Sub New(ByVal e As XElement)
      MyBase.New(e)
    End Sub

    Protected Sub New()
      MyBase.New()
    End Sub

#End Region

#Region "Properties"

    <IsProfileSectionReference()>
    <PropertyCategory("GeneralProperties")>
    Public Property ExistingFileAction As ExistingFileAction
      Get
        ' Getter and setter must use the same key string, or the value written would not be the
        ' one read back.
        Return TypedProperty(Of ExistingFileAction)("ExistingFileAction").TypedValue
      End Get
      Set(value As ExistingFileAction)
        TypedProperty(Of ExistingFileAction)("ExistingFileAction").TypedValue = value
      End Set
    End Property

#End Region

  End Class

End Namespace
