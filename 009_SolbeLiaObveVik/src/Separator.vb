' Defines two parts of a file name definition: a separator with an editable literal Value, and a
' directory separator. Each creates its element in the FileNames namespace with a fresh GUID Id.
' Each display name adds the text it stands for, in quotes, after the base display name.
Imports <xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd">

Namespace SolbeLia.ObveVik
  Public Class SeparatorSection
    Inherits FilenameDefinitionElementSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    Protected Overrides Function CreateElement() As XElement

      ' A new separator starts with an empty Value attribute.
      Dim x = <fn:Separator Id=<%= Guid.NewGuid.ToString %> Value=<%= String.Empty %>>
              </fn:Separator>

      Return x
    End Function

    <PropertyCategory("GeneralProperties")>
    <IsEditableProperty>
    Public Property Value As String
      Get
        Return Me.Property("Value").Value
      End Get
      Set(value As String)
        Me.Property("Value").Value = value
      End Set
    End Property

    Public Overrides ReadOnly Property DisplayName As String
      Get
        ' For a base name B and Value "-", the result is B "-".
        Return $"{MyBase.DisplayName} ""{Value}"""
      End Get
    End Property

  End Class

  Public Class DirectorySeparatorSection
    Inherits FilenameDefinitionElementSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    Protected Overrides Function CreateElement() As XElement
      Dim x = <fn:DirectorySeparator Id=<%= Guid.NewGuid.ToString %>>
              </fn:DirectorySeparator>
      Return x
    End Function

    Public Overrides ReadOnly Property DisplayName As String
      Get
        ' The character shown comes from the running platform, for example a backslash on Windows,
        ' because the element stores no value of its own.
        Return $"{MyBase.DisplayName} ""{IO.Path.DirectorySeparatorChar}"""
      End Get
    End Property
  End Class
End Namespace
