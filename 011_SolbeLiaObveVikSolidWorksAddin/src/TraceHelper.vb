' Tracing to a per-user log file is switched on by a "Trace" value in a current-user registry key.
' When that value parses as True, BeginTrace chooses a numbered log file in a Logs folder under
' the roaming application-data folder. It creates the file and attaches a TextWriterTraceListener
' to the process-wide Trace listeners. EndTrace, or Dispose, detaches and closes that listener.
' Folder, file and naming failures surface as TraceHelperException, while registry failures simply
' leave tracing off.
Imports System.IO
Imports System.Diagnostics
Public Class TraceHelperException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
Public Class TraceHelper
    Implements IDisposable

    ' To detect redundant calls
    Private disposedValue As Boolean

    Private _traceWriter As TextWriterTraceListener
    Private _fileName As String
    Private _regKey As String

    Public Sub New(ByVal registryKey As String, fileName As String)
        _regKey = registryKey
        _fileName = fileName
    End Sub
    ''' <summary>
    ''' Any failure to open or read the key, and any text Boolean.TryParse rejects, leaves result
    ''' False, so tracing stays disabled.
    ''' </summary>
    Private ReadOnly Property IsEnabled As Boolean
        Get
            Dim result As Boolean = False
            Try

                Dim key = Library.RegistryHelper.GetRegistryKey(_regKey, Microsoft.Win32.Registry.CurrentUser, False)
                Dim trace As String = Library.RegistryHelper.ReadRegistryValue(key, "Trace", True)
                Boolean.TryParse(trace, result)
            Catch ex As Exception

            End Try

            Return result
        End Get
    End Property

    Private Function GetNextFileName() As String
        ' Inserts a three-digit index before the extension, e.g. "trace.log" becomes
        ' "trace_{0:000}.log" and index 7 yields "trace_007.log".
        Dim fileNameExt = Path.GetFileNameWithoutExtension(_fileName) & "_{0:000}" & Path.GetExtension(_fileName)

        Dim logPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\GarneRia Software\ObveVik 6\Logs\"
        If Not Directory.Exists(logPath) Then
            Try
                Directory.CreateDirectory(logPath)
            Catch ex As Exception
                Throw New TraceHelperException(String.Format("Could not create trace log directory: '{0}'. Trace is disabled", logPath), ex)
            End Try
        End If

        Dim index As Integer = 1
        Dim lastIndex As Integer = 100
        Dim fileName As String = ""
        Dim stream As Stream = Nothing
        ' Tries indices 1 to 100. A name with no file is used as is, and an existing file is
        ' deleted and its name reused. A file that cannot be deleted, for example one still open,
        ' moves on to the next index.
        Do
            If index > lastIndex Then
                Throw New TraceHelperException(String.Format("Could not get free trace log index file: '{0}'. Trace is disabled.", fileName))
            End If
            fileName = logPath & String.Format(fileNameExt, index)
            If Not File.Exists(fileName) Then
                Exit Do
            End If
            Try
                File.Delete(fileName)
            Catch ex As Exception
                index += 1
                Continue Do
            End Try
            Exit Do
        Loop
        Return fileName
    End Function
    Public Sub BeginTrace()
        ' When disabled no listener is created, so a later EndTrace does nothing.
        If Not IsEnabled Then Exit Sub

        Dim fileName = GetNextFileName()

        Dim stream As Stream = Nothing
        Try
            stream = File.Create(fileName)
        Catch ex As Exception
            Throw New TraceHelperException(String.Format("Could not create trace file '{0}'. Trace is disabled.", fileName) & vbCrLf & ex.Message, ex)
        End Try

        _traceWriter = New TextWriterTraceListener(stream)
        ' Trace.Listeners is shared by the whole process, so all Trace output goes to this file
        ' until EndTrace, and AutoFlush writes each message immediately.
        Trace.Listeners.Add(_traceWriter)
        Trace.AutoFlush = True
    End Sub

    Public Sub EndTrace()
        Try
            If _traceWriter IsNot Nothing Then
                ' Removing before disposing keeps Trace from writing to a closed stream, and
                ' clearing the field makes repeated calls harmless.
                Trace.Listeners.Remove(_traceWriter)
                _traceWriter.Dispose()
                _traceWriter = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "Dispose"

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag makes EndTrace run at most once through Dispose.
        If Not Me.disposedValue Then
            If disposing Then
                EndTrace()
            End If
            Me.disposedValue = True
        End If
    End Sub


    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
