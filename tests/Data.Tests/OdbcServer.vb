Imports System.Data.Common
Imports System.IO
Imports System.Net.Sockets
Imports Xunit

''' <summary>
''' The PostgreSQL server that pg-odbc.sh starts on 127.0.0.1, reached through ODBC.
''' </summary>
Friend Module OdbcServer

    ''' <summary>
    ''' SOLBELIA_TEST_ODBC, else the file pg-odbc.sh writes; Nothing when neither is there or
    ''' nothing listens on the server and port it names.
    ''' </summary>
    Public ReadOnly Property ConnectionString As String
        Get
            Dim value = Environment.GetEnvironmentVariable("SOLBELIA_TEST_ODBC")
            If String.IsNullOrEmpty(value) Then
                Dim dir = If(Environment.GetEnvironmentVariable("SOLBELIA_PG_DIR"), "/tmp/solbelia-data-tests-pg")
                Dim file = Path.Combine(dir, "odbc.connection")
                If Not IO.File.Exists(file) Then Return Nothing
                value = IO.File.ReadAllText(file).Trim()
            End If
            Dim builder As New DbConnectionStringBuilder With {.ConnectionString = value}
            Try
                Using client As New TcpClient()
                    If Not client.ConnectAsync(CStr(builder("Server")), CInt(builder("Port"))).Wait(2000) Then Return Nothing
                End Using
            Catch ex As AggregateException
                Return Nothing
            End Try
            Return value
        End Get
    End Property

End Module

''' <summary>
''' A fact that is skipped when no PostgreSQL server is there for it.
''' </summary>
Public NotInheritable Class OdbcFactAttribute
    Inherits FactAttribute

    Public Sub New()
        If OdbcServer.ConnectionString Is Nothing Then
            Skip = "No PostgreSQL server on 127.0.0.1 for the ODBC test: run tests/Data.Tests/pg-odbc.sh first."
        End If
    End Sub

End Class
