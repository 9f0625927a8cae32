' Four builtin sections hold a table's columns, commands, item definitions and item references. A
' new section creates an empty element with its own name. During legacy parsing, each section
' detaches its element from the document. It then turns the matching child elements into typed
' child sections through the base helper, and finally runs the base parsing.
Imports SolbeLia.Library.Xml
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class TableColumnsSection
    Inherits BuiltinProfileSection

#Region "Constructors"

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Friend Sub New()
      MyBase.New()
    End Sub

#End Region

#Region "Protected Overrides"
    Protected Overrides Sub ParseLegacyData()
      ' The element is detached before its children are read, so after parsing it no longer sits
      ' in the document, while this section keeps its reference and can still read its children.
      If Me.Element().Parent IsNot Nothing Then
        Me.Element.Remove()
      End If
      ' Each cw:VariableColumn child becomes a VariableColumnSection, and base parsing runs only
      ' after these children exist.
      Me.ParseLegacyData(Of VariableColumnSection)(Me.Element.<cw:VariableColumn>, "Variable columns", Nothing)
      MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      Dim result = <cw:Columns/>
      Return result
    End Function

#End Region


  End Class


  Public Class TableCommandsSection
    Inherits BuiltinProfileSection

#Region "Constructors"

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Friend Sub New()
      MyBase.New()
    End Sub

#End Region

#Region "Protected Overrides"

    Protected Overrides Sub ParseLegacyData()
      If Me.Element().Parent IsNot Nothing Then
        Me.Element.Remove()
      End If
      ' Same pattern as for columns, here with cw:Command children becoming CommandSection
      ' children.
      Me.ParseLegacyData(Of CommandSection)(Me.Element.<cw:Command>, "Table commands", Nothing)
      MyBase.ParseLegacyData()
    End Sub


    Protected Overrides Function CreateElement() As XElement
      Dim result = <cw:Commands/>
      Return result
    End Function

#End Region


  End Class

  Public Class TableItemDefinitionsSection
    Inherits BuiltinProfileSection

#Region "Constructors"

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Friend Sub New()
      MyBase.New()
    End Sub

#End Region

#Region "Protected Overrides"

    Protected Overrides Sub ParseLegacyData()
      If Me.Element().Parent IsNot Nothing Then
        Me.Element.Remove()
      End If
      ' The child elements matched are named cw:TableItemDefinitionSection, which differs from the
      ' cw:TableItems name that CreateElement gives this section's own element.
      Me.ParseLegacyData(Of TableItemDefinitionSection)(Me.Element.<cw:TableItemDefinitionSection>, "Table Item Definitions", Nothing)
      MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      Dim result = <cw:TableItems/>
      Return result
    End Function

#End Region


  End Class
  Public Class TableItemReferencesSection
    Inherits BuiltinProfileSection

#Region "Constructors"

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Friend Sub New()
      MyBase.New()
    End Sub

#End Region

#Region "Protected Overrides"

    Protected Overrides Sub ParseLegacyData()
      If Me.Element().Parent IsNot Nothing Then
        Me.Element.Remove()
      End If
      ' Matches cw:TableItemReferenceDefinitionSection children, which differs from the
      ' cw:TableItemReferences name used by CreateElement.
      Me.ParseLegacyData(Of TableItemReferenceDefinitionSection)(Me.Element.<cw:TableItemReferenceDefinitionSection>, "Table item references", Nothing)
      MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      Dim result = <cw:TableItemReferences/>
      Return result
    End Function

#End Region


  End Class


End Namespace
