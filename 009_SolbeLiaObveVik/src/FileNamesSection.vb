' Defines sections for file name and directory name definitions and the built-in container for
' them, all stored in the FileNames namespace rather than the profile namespace. Each definition
' section creates its element with a fresh GUID Id and reports that it is not built in. The
' container first detaches its element from any parent and then parses its FileNameDefinition
' children.
Imports <xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd">

Namespace SolbeLia.ObveVik
  Public Class FileNameDefinitionSection
    Inherits FileNameDefinitionSectionBase

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)

      MyBase.New(e)
    End Sub

    Public Sub New()
      MyBase.New

    End Sub
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
      Dim x = <fn:FileNameDefinition Id=<%= Guid.NewGuid.ToString %>>
              </fn:FileNameDefinition>
      Return x
    End Function
  End Class

  Public Class DirectoryNameDefinitionSection
    Inherits FileNameDefinitionSectionBase

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)

      MyBase.New(e)
    End Sub

    Public Sub New()
      MyBase.New

    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
      Dim x = <fn:DirectoryNameDefinition Id=<%= Guid.NewGuid.ToString %>>
              </fn:DirectoryNameDefinition>
      Return x
    End Function
  End Class


  Public Class FileNamesSection
    Inherits BuiltinProfileSection

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Friend Sub New()
    End Sub

    Protected Overrides Sub ParseLegacyData()
      ' Removing the element from its parent leaves it as a root element outside the document it
      ' was read from. XNode.Remove throws for an element that has no parent, hence the check.
      If Me.Element.Parent IsNot Nothing Then
        Me.Element.Remove()
      End If

      ' Only FileNameDefinition children are selected here, so DirectoryNameDefinition elements
      ' under the container are not parsed by this call.
      Me.ParseLegacyData(Of FileNameDefinitionSection)(Me.Element.<fn:FileNameDefinition>, "Filename Definitions", Nothing)

      MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement

      Return <fn:FileNameDefinitions>
             </fn:FileNameDefinitions>

    End Function

  End Class

End Namespace
