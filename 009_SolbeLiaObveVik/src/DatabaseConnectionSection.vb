' Defines a database data source whose connection class is one of SQL Server, OLE DB or ODBC,
' created by reflection. Legacy parsing reads Query children and turns older connection-type names
' into .NET types. The connection string can embed the profile's directory through a {0}
' placeholder, which OpenConnection applies before it opens the connection.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class DatabaseConnectionSection
        Inherits DataSourceSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New()

        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:DatabaseConnection Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        Protected Overrides Sub ParseLegacyData()

            ParseLegacyData(Of QueryListSection)(Me.Element.<cw:Query>, "Query Lists", Nothing)

            ' Legacy profiles store the connection type as a short name, and each known name is
            ' replaced by its connection class. Any other expression leaves the typed value as it
            ' was; if that value is Nothing, OpenConnection later reports the raw expression.
            Dim ct = Me.TypedProperty(Of Type)("ConnectionType")
            Select Case ct.Expression
                Case "OleDb"
                    ct.TypedValue = GetType(OleDbConnection)
                Case "ODBC"
                    ct.TypedValue = GetType(OdbcConnection)
                Case "SqlServer"
                    ct.TypedValue = GetType(SqlConnection)
            End Select
            MyBase.ParseLegacyData()
        End Sub

        <IsEditableProperty(CanContainPasswordEnviromentVariable:=True,
                            IsMultiline:=True)>
        <PropertyCategory("GeneralProperties")>
        Public Property ConnectionString As String
            Get
                Return Me.[Property]("ConnectionString").Value
            End Get
            Set(value As String)
                Me.[Property]("ConnectionString").Value = value
            End Set
        End Property

        Public ReadOnly Property FormattedConnectionString As String
            Get
                Dim v = ConnectionString
                ' Only strings containing {0} go through String.Format. For example, "Data
                ' Source={0}\app.mdb" with directory C:\Profiles gives "Data
                ' Source=C:\Profiles\app.mdb". Once {0} is present, any other literal brace must
                ' be doubled, or String.Format throws FormatException.
                If v.IndexOf("{0}") >= 0 Then
                    Return String.Format(v, Me.RootSection.Profile.DirectoryName)
                Else
                    Return v
                End If
            End Get
        End Property

        <IsMultipleChoiceProperty()>
        <PropertyCategory("GeneralProperties")>
        Public Property ConnectionType As Type
            Get
                Return TypedProperty(Of Type)("ConnectionType").TypedValue
            End Get
            Set(value As Type)
                TypedProperty(Of Type)("ConnectionType").TypedValue = value
            End Set
        End Property

        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            Select Case prop.PropertyInfo.Name
                Case "ConnectionType"
                    ' These three types are the choices offered for ConnectionType; any other
                    ' property falls back to the base class list.
                    Return New Object() {GetType(SqlConnection), GetType(OdbcConnection), GetType(OleDbConnection)}
            End Select
            Return MyBase.GetPotentialValuesFor(prop)
        End Function

        Public Function OpenConnection() As IDbConnection
            Dim ct = ConnectionType
            If ct Is Nothing Then
                Throw New InvalidOperationException("Invalid connection type: " & Me.[Property]("ConnectionType").Value)
            End If
            ' The type needs a public parameterless constructor and must implement IDbConnection.
            ' The connection comes back already open, so the caller owns it and must close or
            ' dispose it.
            Dim result = DirectCast(Activator.CreateInstance(ct), IDbConnection)
            result.ConnectionString = FormattedConnectionString
            result.Open()
            Return result
        End Function

    End Class
End Namespace
