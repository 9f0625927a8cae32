' Defines the building blocks of file and directory name definitions in the FileNames schema
' namespace. The literal, separator and directory separator sections each create their own fn
' element with a fresh GUID Id, and their display names add the piece's text to the base display
' name. FileNameDefinitionSection and DirectoryNameDefinitionSection are user-editable definitions
' built on a shared base. FileNamesSection is the built-in container that detaches its element
' and, during legacy parsing, collects FileNameDefinition children.
Imports <xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd">

Namespace SolbeLia.ObveVik
Public Class StringLiteralSection
  Inherits FilenameDefinitionElementSection

#Region "Constructors"

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
    MyBase.New()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    ' A new literal starts with an empty Value attribute, so the element already carries Value
    ' before any edit.
    Return <fn:String Id=<%= Guid.NewGuid.ToString %> Value="">
           </fn:String>
  End Function

#End Region

#Region "Properties"

  <PropertyCategory("GeneralProperties")> _
  <IsEditableProperty()> _
  Public Property Value As String
    Get
      Return [Property]("Value").Value
    End Get
    Set(newValue As System.String)
      [Property]("Value").Value = newValue
    End Set
  End Property

#End Region

#Region "Overridable Properties"

  ''' <summary>
  ''' Quotes the literal after the base name. Example: base name X and value abc display as X "abc";
  ''' an empty value shows as X "".
  ''' </summary>
  Public Overrides ReadOnly Property DisplayName As String
    Get
      Return String.Format("{0} ""{1}""", MyBase.DisplayName, Value)
    End Get
  End Property

#End Region
End Class

Public Class SeparatorSection
  Inherits FilenameDefinitionElementSection

#Region "Constructors"

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Like the literal, a new separator starts with an empty Value attribute.
  ''' </summary>
  Protected Overrides Function CreateElement() As XElement
    Return <fn:Separator Id=<%= Guid.NewGuid.ToString %> Value="">
           </fn:Separator>
  End Function

#End Region

#Region "Properties"

  <IsEditableProperty()>
  <PropertyCategory("GeneralProperties")>
  Public Property Value As String
    Get
      Return [Property]("Value").Value
    End Get
    Set(newValue As System.String)
      [Property]("Value").Value = newValue
    End Set
  End Property

#End Region

#Region "Overridable Properties"

  ''' <summary>
  ''' Same format as the literal: base name followed by the quoted separator text.
  ''' </summary>
  Public Overrides ReadOnly Property DisplayName As String
    Get
      Return String.Format("{0} ""{1}""", MyBase.DisplayName, Value)
    End Get
  End Property

#End Region
End Class

Public Class DirectorySeparatorSection
  Inherits FilenameDefinitionElementSection

#Region "Constructors"

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' No Value attribute is written, because the character comes from the platform at display time.
  ''' </summary>
  Protected Overrides Function CreateElement() As XElement
    Return <fn:DirectorySeparator Id=<%= Guid.NewGuid.ToString %>>
           </fn:DirectorySeparator>
  End Function

#End Region

#Region "Overridable Properties"

  Public Overrides ReadOnly Property DisplayName As String
    Get
      ' Uses the running platform's separator character, for example "\" on Windows, so the shown
      ' text can differ between systems.
      Return String.Format("{0} ""{1}""", MyBase.DisplayName, System.IO.Path.DirectorySeparatorChar)
    End Get
  End Property

#End Region
End Class

Public Class FileNameDefinitionSection
  Inherits FileNameDefinitionSectionBase

#Region "Constructors"

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
    MyBase.New()
  End Sub

#End Region

#Region "Properties"

  Public Overrides ReadOnly Property IsBuiltinSection As Boolean
    Get
      Return False
    End Get
  End Property

#End Region

#Region "Overriden Methods"

  Protected Overrides Function CreateElement() As XElement
   Return <fn:FileNameDefinition Id=<%= Guid.NewGuid.ToString %>>
          </fn:FileNameDefinition>
  End Function

#End Region
End Class

Public Class DirectoryNameDefinitionSection
  Inherits FileNameDefinitionSectionBase

#Region "Construction"

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
    MyBase.New()
  End Sub

#End Region

#Region "Overridable Properties"

  Public Overrides ReadOnly Property IsBuiltinSection As Boolean
    Get
      Return False
    End Get
  End Property

#End Region

#Region "Overridden Methods"

  Protected Overrides Function CreateElement() As XElement
    Return <fn:DirectoryNameDefinition Id=<%= Guid.NewGuid.ToString %>>
           </fn:DirectoryNameDefinition>
  End Function

#End Region
End Class

''' <summary>
''' Built-in section holding the file name definitions of a profile.
''' </summary>
Public Class FileNamesSection
  Inherits BuiltinProfileSection

#Region "Constructors"

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Friend Sub New()
    MyBase.New()
  End Sub

#End Region

#Region "Overriden Methods"

  Protected Overrides Sub ParseLegacyData()

    ' Detaches the element from its XML parent before the definitions are parsed.
    If Element.Parent IsNot Nothing Then
      Element.Remove()
    End If

    ' Only FileNameDefinition children are collected here, under the label "Filename Definitions".
    MyBase.ParseLegacyData(Of FileNameDefinitionSection)(Element.<fn:FileNameDefinition>, _
                                                         "Filename Definitions")
    MyBase.ParseLegacyData()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Return <fn:FileNameDefinitions>
           </fn:FileNameDefinitions>
  End Function

#End Region
End Class

End Namespace
