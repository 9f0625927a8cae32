' Abstract list section that adds an editable Path, stored under the "Path" key of the property
' store. Its constructors only forward to ListSection; one overload types the parent as
' HttpListsSection.
Namespace SolbeLia.ObveVik
  Public MustInherit Class HttpListSection
    Inherits ListSection

#Region "Construction"

    Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Protected Sub New(parent As HttpListsSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New()
      MyBase.New()
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub
#End Region

#Region "Properties"
    <IsEditableProperty()> _
    Public Property Path As String
      Get
        Return [Property]("Path").Value
      End Get
      Set(value As String)
        [Property]("Path").Value = value
      End Set
    End Property
#End Region

  End Class
End Namespace
