' Abstract base for user-defined profile sections that adds two editable general properties, Name
' and Description, each kept under its own key through the inherited Property lookup rather than
' in a field; its three constructors only forward to the base.
Namespace SolbeLia.ObveVik
Public MustInherit Class DataSourceSection
  Inherits UserDefinedProfileSection

  Protected Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Protected Sub New()
  MyBase.New()
  End Sub
  Protected Sub New(ByVal e As XElement)
  MyBase.New(e)
  End Sub

  ''' <summary>
  ''' Getter and setter both pass through the "Name" entry, so nothing is cached here.
  ''' </summary>
  <IsEditableProperty(), PropertyCategory("GeneralProperties")>
Public Property Name As String
    Get
      Return [Property]("Name").Value
    End Get
    Set(ByVal value As String)
      [Property]("Name").Value = value
    End Set
  End Property
  <IsEditableProperty(), PropertyCategory("GeneralProperties")>
  Public Property Description As String
    Get
      Return [Property]("Description").Value
    End Get
    Set(ByVal value As String)
      [Property]("Description").Value = value
    End Set
  End Property
End Class
End Namespace
