' Defines group keys for data columns. GroupKeysSection is a built-in container in the profile
' namespace whose GroupKey children become GroupKeySection objects. Each GroupKeySection is a
' user-defined entry with a fresh GUID Id and one editable Key text property. When parsing, the
' container first detaches its element from any parent tree, as the file-names container does, and
' then hands over to the base parsing.
#Region "Imports"
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Windows.Input
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Settings
Imports System.Collections.Generic
#End Region

Namespace SolbeLia.ObveVik
Public Class GroupKeysSection
    Inherits BuiltinProfileSection

    Friend Sub New()
        CType(Me.Parent, DetachedXmlElementSection).Element.Add(Element)
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.new(e)
    End Sub

    Protected Overrides Sub ParseLegacyData()
        Dim cwProfileNs As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim groupKeyElemName = cwProfileNs.GetName("GroupKey")
        ' XElement.Remove throws when there is no parent, hence the check; afterwards the element
        ' stands on its own.
        If Element.Parent IsNot Nothing Then Element.Remove()
        ParseLegacyData(Of GroupKeySection)(Element.Elements(groupKeyElemName), "Group keys", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
        Return <cw:GroupKeys xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
    End Function

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return True
        End Get
    End Property
End Class

Public Class GroupKeySection
    Inherits UserDefinedProfileSection

    Friend Sub New()
        CType(Me.Parent, DetachedXmlElementSection).Element.Add(Element)
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.new(e)
    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        ' A new GUID for each key keeps the Id unique even when two keys share the same Key text.
        Dim elem = <cw:GroupKey Id=<%= Guid.NewGuid.ToString %> xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
        Return elem
    End Function

    <IsEditableProperty()>
    Public Overloads Property Key() As String
        Get
            Return [Property]("Key").Value
        End Get
        Set(ByVal value As String)
            [Property]("Key").Value = value
        End Set
    End Property
End Class
End Namespace
