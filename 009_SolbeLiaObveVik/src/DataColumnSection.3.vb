' Represents one user-defined data column in a profile, stored as a Column element with its own
' GUID Id. The column's name is a profile property whose setter passes each real change to
' RenameColumn before storing it, and the display name follows that name. Legacy GroupKey children
' are parsed into GroupKeySection objects, while GroupKeys reads the keys from a GroupKeysSection
' child. QueryParameterName derives a SQL-style parameter name from the Id.
#Region "Imports"
Imports System.Data.OleDb
Imports System.ComponentModel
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
Public Class DataColumnSection
    Inherits UserDefinedProfileSection

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New()

    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.new(e)
    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property

    Private _queryParameterName As String

    Public ReadOnly Property QueryParameterName() As String
        Get
            ' The value is computed once and cached; for example, an Id of "Part Number" gives
            ' "@PartNumber". A later change to Id is not reflected, because the cached value is
            ' kept.
            If _queryParameterName Is Nothing Then
                _queryParameterName = "@" & Id.Replace(" ", "")
            End If
            Return _queryParameterName
        End Get
    End Property


    Protected Overrides Function CreateElement() As XElement
        Return <cw:Column Id=<%= Guid.NewGuid.ToString %> xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
    End Function


    Protected Overrides Sub ParseLegacyData()
        Dim cwProfileNs As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim groupKeyElemName = cwProfileNs.GetName("GroupKey")
        Me.ParseLegacyData(Of GroupKeySection)(Element.Elements(groupKeyElemName), "Group keys", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Public ReadOnly Property GroupKeys As IEnumerable(Of GroupKeySection)
        Get
            Dim result = New List(Of GroupKeySection)
            ' Only the first GroupKeysSection child is used, and when there is none an empty list
            ' is returned rather than Nothing.
            Dim keysSection = (From c In Me.Children Where TypeOf c Is GroupKeysSection Select DirectCast(c, GroupKeysSection)).FirstOrDefault
            If keysSection IsNot Nothing Then
                Dim keys = (From c In keysSection.Children Where TypeOf c Is GroupKeySection Select DirectCast(c, GroupKeySection))
                result.AddRange(keys)
            End If
            Return result
        End Get
    End Property

    <Category("GeneralProperties"), IsEditableProperty()>
    Public Overloads Property Name() As String
        Get
            Return [Property]("Name").Value
        End Get
        Set(ByVal value As String)
            ' Assigning the name it already has does nothing, so RenameColumn sees only real
            ' changes and is called while the old name is still stored.
            If [Property]("Name").Value <> value Then
                RenameColumn([Property]("Name").Value, value)
                [Property]("Name").Value = value
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return Name
        End Get
    End Property

    Private Sub RenameColumn(ByVal oldName As String, ByVal newName As String)

    End Sub
End Class
End Namespace
