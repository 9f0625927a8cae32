' Wraps a DatabaseConnection element that holds a connection string and a provider type, and is
' compiled only when LISA is not defined. Each Query child element becomes a QueryListSection.
' OpenConnection chooses an ADO.NET provider from ConnectionType, gives it the formatted
' connection string and returns the connection already open. The caller then owns it and must
' close it.
#If Not LISA Then
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class DatabaseConnectionSection
        Inherits DataSourceSection


        ''' <summary>
        ''' Builds the connection from a serialized section, and requires a DatabaseListsSection as
        ''' parent.
        ''' </summary>
        Public Sub New(parent As DatabaseListsSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub


        Public Sub New(parent As ProfileSection)
            MyBase.New(parent)
        End Sub

        Public Sub New(parent As ProfileSection, e As XElement)
            MyBase.New(parent, e)
        End Sub

        Protected Overrides Function CreateElement() As XElement
            ' Create element
            Dim myElement As XElement = <cw:DatabaseConnection Id="TempId"/>
            Return myElement
        End Function

        Public Overrides Sub CreateChildren()

            Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")

            Dim querySetXName As XName = ns + "Query"
            ' Query elements, not QueryList elements, are what become QueryListSection children.
            For Each querySetElement In Element.Elements(querySetXName)
                AddChild(New QueryListSection(Me, querySetElement), -1)
            Next

            MyBase.CreateChildren()

        End Sub

        Public Property ConnectionString As String
            Get
                Return Element.@ConnectionString
            End Get
            Set(value As String)
                Element.@ConnectionString = value

            End Set
        End Property

        Public ReadOnly Property FormattedConnectionString As String
            Get
                Dim result As String = ConnectionString
                ' A "{0}" in the string is replaced with the profile's directory name, so "Data
                ' Source={0}\data.mdb" with directory D:\work gives "Data
                ' Source=D:\work\data.mdb". Once "{0}" is present, String.Format throws
                ' FormatException for any other brace index such as "{1}", because only one
                ' argument is passed.
                If result.IndexOf("{0}") >= 0 Then
                    Return String.Format(result, Root.Profile.DirectoryName)
                Else
                    Return result
                End If
            End Get
        End Property

        Public Property ConnectionType As String
            Get
                Return Element.@ConnectionType
            End Get
            Set(value As String)
                Element.@ConnectionType = value

            End Set
        End Property


        Public Function OpenConnection() As IDbConnection
            Dim connection As IDbConnection


            ' The three accepted values are "OleDb", "ODBC" and "SqlServer". Any other value,
            ' Nothing included, throws InvalidOperationException before a connection object
            ' exists.
            Select Case ConnectionType
                Case "OleDb"
                    connection = New OleDb.OleDbConnection
                Case "ODBC"
                    connection = New Odbc.OdbcConnection
                Case "SqlServer"
                    connection = New SqlClient.SqlConnection
                Case Else
                    Throw New InvalidOperationException("Invalid connection type: " & ConnectionType)

            End Select

            ' FormattedConnectionString is used, so the "{0}" directory substitution takes place
            ' before the provider sees the string.
            connection.ConnectionString = FormattedConnectionString

            connection.Open()

            Return connection

        End Function

        Public Overrides ReadOnly Property DragDropBehavior As DragDropBehavior
            Get
                Return DragDropBehavior.CanBeCopied
            End Get
        End Property


        Public Overrides ReadOnly Property ValidDropTypes As IEnumerable(Of Type)
            Get
                Return New Type() {GetType(QueryListSection)}
            End Get
        End Property

    End Class
End Namespace
#End If
