' Defines the profile sections for file-name definitions, directory-name definitions and the
' built-in container that holds them, each backed by an XElement in the FileNames 1.2.0 schema
' namespace. The two definition classes differ only in the element they create and in the parent
' type their public constructor accepts, and both report themselves as user-defined rather than
' built-in. When FileNamesSection parses its stored XML, it detaches its element, turns each
' FileNameDefinition child into a FileNameDefinitionSection, and then hands over to the base
' parsing.
Imports System.Xml.Linq
Imports SolbeLia.Library.Common

Namespace SolbeLia.ObveVik
Public Class FileNameDefinitionSection
    Inherits FileNameDefinitionSectionBase

    Public Sub New(ByVal parent As FileNamesSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)

    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.new(e)
    End Sub

    Public Sub New()

    End Sub


    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        ' Each new definition gets a fresh GUID string as its Id, so two definitions created one
        ' after the other never share an Id.
        Return <fn:FileNameDefinition Id=<%= Guid.NewGuid.ToString %> xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd"/>
    End Function


End Class

Public Class DirectoryNameDefinitionSection
    Inherits FileNameDefinitionSectionBase

    Public Sub New(ByVal parent As DirectoryNamesSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)

    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.new(e)
    End Sub

    Public Sub New()

    End Sub


    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        Return <fn:DirectoryNameDefinition Id=<%= Guid.NewGuid.ToString %> xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd"/>
    End Function

End Class

Public Class FileNamesSection
    Inherits BuiltinProfileSection

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Friend Sub New()

    End Sub


    Protected Overrides Sub ParseLegacyData()
        Dim cwProfileNs As XNamespace = "http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd"
        Dim defElemName = cwProfileNs.GetName("FileNameDefinition")
        ' XElement.Remove throws when the element has no parent, hence the check; afterwards,
        ' edits to the element no longer show in the tree it came from.
        If Element.Parent IsNot Nothing Then Element.Remove()
        ' Only children named FileNameDefinition in the schema namespace are matched, so
        ' DirectoryNameDefinition elements are not picked up here.
        Me.ParseLegacyData(Of FileNameDefinitionSection)(Element.Elements(defElemName), "Filename Definitions", Nothing)
        MyBase.ParseLegacyData()
    End Sub


    Protected Overrides Function CreateElement() As XElement
        Return <fn:FileNameDefinitions xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd"/>
    End Function
End Class
End Namespace
