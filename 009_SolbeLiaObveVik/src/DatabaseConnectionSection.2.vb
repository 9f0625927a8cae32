' Defines a database connection section and the built-in list section that holds such connections,
' both stored in the ObveVik profile namespace. A connection section keeps a connection string and
' a connection Type. During legacy parsing, the Type is set from the stored names OleDb, ODBC or
' SqlServer. OpenConnection creates an instance of that Type, gives it the formatted connection
' string, with the profile's directory in place of "{0}", and opens it.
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
      Dim x = <cw:DatabaseConnection Id=<%= Guid.NewGuid.ToString %>>
              </cw:DatabaseConnection>

      Return x

    End Function

    Protected Overrides Sub ParseLegacyData()
      ' Query child elements are parsed as QueryListSection children, with Nothing where
      ' DataFolderSection passes a factory function.
      Me.ParseLegacyData(Of QueryListSection)(Me.Element.<cw:Query>, "Query Lists", Nothing)

      Dim connTypeProp = Me.TypedProperty(Of Type)("ConnectionType")

      ' The raw Expression text chooses the Type. Any text other than the three names below leaves
      ' TypedValue as it was, so OpenConnection may later see Nothing and throw.
      Select Case connTypeProp.Expression

        Case "OleDb"
          connTypeProp.TypedValue = GetType(OleDb.OleDbConnection)

        Case "ODBC"
          connTypeProp.TypedValue = GetType(Odbc.OdbcConnection)

        Case "SqlServer"
          connTypeProp.TypedValue = GetType(SqlClient.SqlConnection)

      End Select

      MyBase.ParseLegacyData()
    End Sub

    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property ConnectionString As String
      Get
        Return Me.Property("ConnectionString").Value
      End Get
      Set(value As String)
        Me.Property("ConnectionString").Value = value
      End Set
    End Property

    Public ReadOnly Property FormattedConnectionString As String
      Get
        Dim cs = Me.ConnectionString
        ' The profile's directory fills "{0}". For example, "Data Source={0}\db.mdb" with
        ' directory C:\P gives "Data Source=C:\P\db.mdb". Any other brace is then also read by
        ' String.Format ("{{" gives "{"); where that fails, as with "{SQL Server}", only "{0}" is
        ' replaced and the other braces are left as they are.
        If cs.IndexOf("{0}") >= 0 Then
          Try
            Return String.Format(cs, Me.RootSection.Profile.DirectoryName)
          Catch ex As FormatException
            Return cs.Replace("{0}", Me.RootSection.Profile.DirectoryName)
          End Try
        Else
          Return cs
        End If
      End Get
    End Property

    <IsMultipleChoiceProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property ConnectionType As Type
      Get
        Return Me.TypedProperty(Of Type)("ConnectionType").TypedValue
      End Get
      Set(value As Type)
        Me.TypedProperty(Of Type)("ConnectionType").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Offers the three provider connection types as the choices for ConnectionType, which is
    ''' marked as a multiple-choice property. Every other property gets the base class's choices.
    ''' </summary>
    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)

      Select Case prop.PropertyInfo.Name
        Case "ConnectionType"
          Return {GetType(SqlClient.SqlConnection), GetType(Odbc.OdbcConnection), GetType(OleDb.OleDbConnection)}
        Case Else
          Return MyBase.GetPotentialValuesFor(prop)
      End Select

    End Function

    Public Function OpenConnection() As System.Data.IDbConnection

      Dim connType As Type = Me.ConnectionType
      ' When the type is missing or unrecognized, the error shows the raw stored text of
      ' ConnectionType.
      If connType Is Nothing Then
        Throw New InvalidOperationException("Invalid connection type: " & Me.Property("ConnectionType").Value)
      End If

      ' CreateInstance needs a public parameterless constructor, which each of the three offered
      ' types has. The cast throws for a type that does not implement IDbConnection.
      Dim conn As IDbConnection = CType(Activator.CreateInstance(connType), IDbConnection)

      ' If setting the string or opening fails, the new connection is disposed before the
      ' exception is rethrown, so callers only ever receive a connection that opened.
      Try
        conn.ConnectionString = Me.FormattedConnectionString

        conn.Open()
      Catch
        conn.Dispose()
        Throw
      End Try

      ' The caller owns the returned open connection and must dispose it.
      Return conn
    End Function

  End Class

  Public Class DatabaseListsSection
    Inherits ListTypeSection

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Friend Sub New()

    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return True
      End Get
    End Property

    Protected Overrides Sub ParseLegacyData()
      ' Each DatabaseConnection child element becomes a DatabaseConnectionSection.
      Me.ParseLegacyData(Of DatabaseConnectionSection)(Me.Element.<cw:DatabaseConnection>, "Database Connections", Nothing)

      MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      ' The container element has no Id attribute, unlike the user-defined sections, which each
      ' get a fresh GUID.
      Dim x = <cw:Lists>
              </cw:Lists>
      Return x
    End Function
  End Class
End Namespace
