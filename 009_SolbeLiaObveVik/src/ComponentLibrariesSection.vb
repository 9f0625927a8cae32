' Models the database connections stored in a profile. DatabaseListsSection is the built-in
' container whose DatabaseConnection children become DatabaseConnectionSection objects, and each
' connection in turn turns its Query children into QueryListSection objects. A connection keeps
' its connection string and its connection class as profile properties, and legacy text names for
' the class are mapped to .NET types during parsing. OpenConnection ties these together: it
' instantiates the stored type, applies the connection string with the profile directory
' substituted, and opens the connection.
#Region "Imports"
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml
Imports System.Data
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Settings
Imports System.Collections.Generic
#End Region

Namespace SolbeLia.ObveVik
Public Class DatabaseConnectionSection
    Inherits DataSourceSection


    Public Sub New(ByVal parent As DatabaseListsSection, ByVal serializedSection As SerializedProfileSection)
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

    Protected Overrides Function CreateElement() As XElement
        Return <cw:DatabaseConnection Id=<%= Guid.NewGuid.ToString %> xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
    End Function

    ''' <summary>
    ''' Legacy profiles store the connection type as text. The three known names are replaced by the
    ''' matching ADO.NET connection types before the base parsing runs, and any other text leaves
    ''' the typed value as it was.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        Dim cwProfileNs As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim queryElemName = cwProfileNs.GetName("Query")
        Me.ParseLegacyData(Of QueryListSection)(Element.Elements(queryElemName), "Query Lists", Nothing)
        Dim connectionTypeProp = TypedProperty(Of Type)("ConnectionType")
        Dim connectionTypeName = connectionTypeProp.Expression
        If connectionTypeName = "OleDb" Then
            connectionTypeProp.TypedValue = GetType(System.Data.OleDb.OleDbConnection)
        ElseIf connectionTypeName = "ODBC" Then
            connectionTypeProp.TypedValue = GetType(System.Data.Odbc.OdbcConnection)
        ElseIf connectionTypeName = "SqlServer" Then
            connectionTypeProp.TypedValue = GetType(System.Data.SqlClient.SqlConnection)
        End If
        MyBase.ParseLegacyData()
    End Sub

    <IsEditableProperty, Category("GeneralProperties")>
    Public Overloads Property ConnectionString() As String
        Get
            Return [Property]("ConnectionString").Value
        End Get
        Set(ByVal value As String)
            [Property]("ConnectionString").Value = value
        End Set
    End Property

    Public ReadOnly Property FormattedConnectionString As String
        Get
            Dim s = ConnectionString
            ' Only a "{0}" placeholder triggers formatting. For example, "Data
            ' Source={0}\parts.mdb" with profile directory C:\Profiles gives "Data
            ' Source=C:\Profiles\parts.mdb". Once formatting runs, any other braces in the string
            ' must also be valid format items, or String.Format throws.
            If s.IndexOf("{0}") >= 0 Then
                Return String.Format(s, RootSection.Profile.DirectoryName)
            End If
            Return s
        End Get
    End Property

    <IsMultipleChoiceProperty, Category("GeneralProperties")>
    Public Overloads Property ConnectionType() As Type
        Get
            Return TypedProperty(Of Type)("ConnectionType").TypedValue
        End Get
        Set(ByVal value As Type)
            TypedProperty(Of Type)("ConnectionType").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Supplies the choice list for the multiple-choice ConnectionType property, and every other
    ''' property falls back to the base list.
    ''' </summary>
    Friend Overrides Function GetPotentialValuesFor(ByVal prop As ProfileSectionProperty) As IEnumerable(Of Object)
        Select Case prop.PropertyInfo.Name
            Case "ConnectionType"
                Return New Object() {GetType(System.Data.SqlClient.SqlConnection),
                                     GetType(System.Data.Odbc.OdbcConnection),
                                     GetType(System.Data.OleDb.OleDbConnection)}
            Case Else
                Return MyBase.GetPotentialValuesFor(prop)
        End Select
    End Function

    Public Function OpenConnection() As IDbConnection
        Dim connType = ConnectionType
        ' A stored type name that did not resolve leaves ConnectionType as Nothing, and the
        ' message repeats the raw text so the bad value is visible.
        If connType Is Nothing Then Throw New InvalidOperationException("Invalid connection type: " & [Property]("ConnectionType").Value)
        ' The type needs a public parameterless constructor and must implement IDbConnection;
        ' otherwise creation or the cast throws before the Try block is reached.
        Dim result = DirectCast(Activator.CreateInstance(connType), IDbConnection)
        Try
            result.ConnectionString = FormattedConnectionString
            ' On success the connection is returned already open and is not disposed here, so the
            ' caller has to close it.
            result.Open()
        Catch
            ' A connection that fails on the connection string or on Open is disposed before the
            ' exception is rethrown, so it is not left behind on failure.
            result.Dispose()
            Throw
        End Try
        Return result
    End Function
End Class

Public Class DatabaseListsSection
    Inherits BuiltinProfileSection

    Friend Sub New(ByVal e As XElement)
        MyBase.new(e)
    End Sub

    Friend Sub New()

    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Sub ParseLegacyData()
        Dim cwProfileNs As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim databaseElemName = cwProfileNs.GetName("DatabaseConnection")
        ' Only DatabaseConnection elements in the profile namespace are turned into connection
        ' sections here.
        Me.ParseLegacyData(Of DatabaseConnectionSection)(Element.Elements(databaseElemName), "Database Connections", Nothing)
        MyBase.ParseLegacyData()
    End Sub


    Protected Overrides Function CreateElement() As XElement
        Return <cw:Lists xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
    End Function
End Class
End Namespace
