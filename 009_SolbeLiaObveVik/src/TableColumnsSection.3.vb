' Built-in container sections for table exports, columns, commands, item definitions and item
' references, each creating its own empty container element. Every one except exports overrides
' ParseLegacyData. Each override picks its legacy child elements and detaches its own element from
' the document. It then passes those children, with a group name, to the generic ParseLegacyData
' for the item type and finally runs the base parsing.
Imports System.Drawing.Design
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' Has no legacy parsing of its own; it only supplies an empty cw:Exports element.
''' </summary>
Public Class TableExportsSection
    Inherits BuiltinProfileSection

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub


    Friend Sub New()
    End Sub
    Protected Overrides Function CreateElement() As XElement
        Dim e = <cw:Exports/>
        Return e
    End Function
End Class

Public Class TableColumnsSection
    Inherits BuiltinProfileSection

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub


    Friend Sub New()
    End Sub

    Protected Overrides Sub ParseLegacyData()
        ' This query is lazy. Removing the container below keeps its children attached to it, so
        ' the query still finds the cw:VariableColumn items when it is enumerated.
        Dim itemsElement = Element.<cw:VariableColumn>
        If Element.Parent IsNot Nothing Then
            ' XNode.Remove throws when there is no parent, so the container is detached only while
            ' it is still in the document.
            Element.Remove()
        End If
        ParseLegacyData(Of VariableColumnSection)(itemsElement, "Variable columns", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
        Dim e = <cw:Columns/>
        Return e
    End Function
End Class

''' <summary>
''' Same pattern as TableColumnsSection, for cw:Command items grouped as "Table commands".
''' </summary>
Public Class TableCommandsSection
    Inherits BuiltinProfileSection

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub


    Friend Sub New()
    End Sub
    Protected Overrides Sub ParseLegacyData()
        Dim itemsElement = Element.<cw:Command>
        If Element.Parent IsNot Nothing Then
            Element.Remove()
        End If
        ParseLegacyData(Of CommandSection)(itemsElement, "Table commands", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
        Dim e = <cw:Commands/>
        Return e
    End Function
End Class

''' <summary>
''' Same pattern, for cw:TableItemDefinitionSection items grouped as "Table Item Definitions".
''' </summary>
Public Class TableItemDefinitionsSection
    Inherits BuiltinProfileSection

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub


    Friend Sub New()
    End Sub

    Protected Overrides Sub ParseLegacyData()
        Dim itemsElement = Element.<cw:TableItemDefinitionSection>
        If Element.Parent IsNot Nothing Then
            Element.Remove()
        End If
        ParseLegacyData(Of TableItemDefinitionSection)(itemsElement, "Table Item Definitions", Nothing)
        MyBase.ParseLegacyData()
    End Sub


    Protected Overrides Function CreateElement() As XElement
        Dim e = <cw:TableItems/>
        Return e
    End Function
End Class

''' <summary>
''' Same pattern, for cw:TableItemReferenceDefinitionSection items grouped as "Table item
''' references".
''' </summary>
Public Class TableItemReferencesSection
    Inherits BuiltinProfileSection

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub


    Friend Sub New()
    End Sub

    Protected Overrides Sub ParseLegacyData()
        Dim itemsElement = Element.<cw:TableItemReferenceDefinitionSection>
        If Element.Parent IsNot Nothing Then
            Element.Remove()
        End If
        ParseLegacyData(Of TableItemReferenceDefinitionSection)(itemsElement, "Table item references", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
        Dim e = <cw:TableItemReferences/>

        Return e
    End Function
End Class

End Namespace
