' Provides a data source that reads tables from a relational database through an OleDb, Odbc or
' SQL Server connection chosen by ConnectionType. FillDataset opens one connection, walks the
' table queries, finds or creates the table each query names in the DataSet, lets the query fill
' it, and closes the connection in a Finally block. The connection field is shared state: it is
' set by OpenConnection, exposed to the assembly through Connection, and cleared by
' CloseConnection. Each traced Enter is paired with a Leave on both the success and error paths.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Xml.Linq
Imports SolbeLia.Interfaces.Data
Imports SolbeLia.Library.Diagnostics

Public Class DataBaseDataSource
    Inherits DataSource


    ''' <summary>
    ''' Applied to the provider connection each time OpenConnection runs, so changes take effect on
    ''' the next open.
    ''' </summary>
    Private _connectionString As String

    Private _connectionType As ConnectionType

    ''' <summary>
    ''' Set by each OpenConnection and reset to Nothing by CloseConnection; it stays Nothing between
    ''' fills.
    ''' </summary>
    Private _connection As IDbConnection

    Sub New()
    End Sub

    Public Property ConnectionString() As String
        Get
            Return _connectionString
        End Get
        Set(ByVal value As String)
            _connectionString = value
        End Set
    End Property

    Public Property ConnectionType() As ConnectionType
        Get
            Return _connectionType
        End Get
        Set(ByVal value As ConnectionType)
            _connectionType = value
        End Set
    End Property

    ''' <summary>
    ''' The live connection is reachable here only between OpenConnection and CloseConnection.
    ''' </summary>
    Friend ReadOnly Property Connection() As IDbConnection
        Get
            Return _connection
        End Get
    End Property

    ''' <summary>
    ''' Creates a new connection for the current ConnectionType, assigns ConnectionString and opens
    ''' it; any failure is traced and rethrown as a ConnectionException that wraps the original
    ''' exception.
    ''' </summary>
    Friend Sub OpenConnection()
        StructuredTraceSource.Instance.TraceInformation($"Opening Database Connection {Name}...")

        StructuredTraceSource.Instance.Enter()
        Try
            _connection = CreateConnection(ConnectionType)
            _connection.ConnectionString = ConnectionString
            _connection.Open()

        Catch e As Exception
            StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, $"Error: {e.Message}")
            ' Balances the Enter above, because the success-path Leave below is not reached when
            ' throwing.
            StructuredTraceSource.Instance.Leave()
            Throw New ConnectionException($"Opening database connection failed: {e.Message}", e)
        End Try
        StructuredTraceSource.Instance.TraceInformation("Database connection opened successfully")
        StructuredTraceSource.Instance.Leave()

    End Sub

    ''' <summary>
    ''' Does nothing beyond tracing when no connection is held, so it can run from Finally blocks
    ''' even after a failed open.
    ''' </summary>
    Friend Sub CloseConnection()
        StructuredTraceSource.Instance.TraceInformation($"Closing Database connection {Name}...")

        If _connection IsNot Nothing Then
            _connection.Dispose()
            _connection = Nothing
        End If

        StructuredTraceSource.Instance.TraceInformation("Database connection closed successfully")

    End Sub

    ''' <summary>
    ''' fillData is passed unchanged to each query's FillTable. The method returns True once every
    ''' query has run; otherwise the exception propagates after the connection is closed.
    ''' </summary>
    Public Overrides Function FillDataset(ByVal fillData As Boolean) As Boolean
        StructuredTraceSource.Instance.TraceInformation($"Filling Dataset {DataSet.DataSetName} from {Name}")
        StructuredTraceSource.Instance.Enter()

        Try
            ' A single connection serves every query in the loop.
            OpenConnection()
            For Each tableQuery As Query In Me.DataTableSources
                ' only fill if the table is associated with a query
                If Not String.IsNullOrEmpty(tableQuery.TableRef) Then


                    ' Reuses an existing table whose Id equals the query's TableRef, so repeated
                    ' fills do not add duplicate tables.
                    Dim linq = DataSet.Tables.Cast(Of Object)().Where(Function(dt) DirectCast(dt, DataTable).Id = tableQuery.TableRef).[Select](Function(dt) DirectCast(dt, DataTable))

                    Dim table As DataTable
                    If linq.Count > 0 Then
                        ' table already created
                        table = linq.First()
                    Else
                        ' create table
                        table = New DataTable(tableQuery.TableRef)
                        DataSet.Tables.Add(table)
                    End If

                    ' fill table
                    tableQuery.FillTable(table, fillData)
                End If
            Next

        Catch e As Exception
            StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, $"Error: {e.Message}")
            StructuredTraceSource.Instance.Leave()
            Throw
        Finally
            ' Runs whether filling succeeded or threw, so the connection is never left open after
            ' this method.
            CloseConnection()
        End Try

        StructuredTraceSource.Instance.TraceInformation($"DataSet filled successfully")
        StructuredTraceSource.Instance.Leave()

        Return True
    End Function

    ''' <summary>
    ''' Hands the table to the first query whose TableRef equals the table's Id and returns that
    ''' query's result; if no query matches, it returns False. It opens no connection itself.
    ''' </summary>
    Protected Overrides Function FillTable(ByVal table As DataTable, ByVal fillData As Boolean) As Boolean

        StructuredTraceSource.Instance.TraceInformation($"Filling DataTable {table.TableName}")
        StructuredTraceSource.Instance.Enter()

        Dim success As Boolean = False
        Try
            If table Is Nothing Then
                Throw New ArgumentNullException("table")
            End If

            For Each tableQuery As Query In Me.DataTableSources
                If tableQuery.TableRef IsNot Nothing AndAlso tableQuery.TableRef.Equals(table.Id) Then
                    Return tableQuery.FillTable(table, fillData)
                End If
            Next

        Catch e As Exception
            StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, $"Error: {e.Message}")
            StructuredTraceSource.Instance.Leave()
            Throw
        End Try

        StructuredTraceSource.Instance.TraceInformation("DataTable filled successfully")
        StructuredTraceSource.Instance.Leave()

        Return success
    End Function

    ''' <summary>
    ''' SqlServer goes through SqlClientFactory, while OleDb and Odbc are constructed directly;
    ''' Oracle and any other value yield Nothing.
    ''' </summary>
    Private Function CreateConnection(ByVal ConnectionType As ConnectionType) As IDbConnection
        Select Case ConnectionType
            Case Data.DataSource.ConnectionType.OleDb
                Return New OleDbConnection
            Case Data.DataSource.ConnectionType.Odbc
                Return New OdbcConnection
            Case Data.DataSource.ConnectionType.SqlServer
                Return SqlClientFactory.Instance.CreateConnection
            Case Data.DataSource.ConnectionType.Oracle
                Return Nothing
            Case Else
                Return Nothing
        End Select

    End Function

    Public Overrides Function ToXml() As XElement
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Returns whether the state is Open right after opening; an open failure surfaces as the
    ''' ConnectionException from OpenConnection, and the connection is closed in every case.
    ''' </summary>
    Public Overrides Function TestConnection() As Boolean
        Try
            OpenConnection()
            Return _connection.State = ConnectionState.Open
        Finally
            CloseConnection()
        End Try
    End Function


End Class
