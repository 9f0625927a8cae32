Imports SolbeLia.Library.Common
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Runtime.CompilerServices
Imports System.Text

Namespace SolbeLia.Library.Application
Partial Public Class UsageRecorder

    ''' <summary>
    ''' True only when the archive was uploaded and the log files deleted. False covers an empty log
    ''' folder or an upload that returned no body. Exceptions are not caught.
    ''' </summary>
    Public Async Function SendUsageData() As Task(Of Boolean)
        Trace.TraceInformation("Starting to send usage data to server...", Me.GetType.Name)
        Dim LogDirectory As New DirectoryInfo(_logPath)
        If LogDirectory.GetFiles.Length = 0 Then
            Trace.TraceInformation("No log files to send.", Me.GetType.Name)
            Return False
        End If

        Trace.TraceInformation("Creating zip archive...", Me.GetType.Name)
        Dim TempPath As String = Path.GetTempPath
        ' A GUID name keeps concurrent or leftover archives in the temp folder from colliding.
        Dim ZipFileName As String = String.Format("{0}{1}.zip", TempPath, Guid.NewGuid)
        Dim LogFiles As FileInfo() = LogDirectory.GetFiles

        Try
            ZipFile.CreateFromDirectory(_logPath, ZipFileName)
            If File.Exists(ZipFileName) Then
                If Await UploadFile(ZipFileName) Then
                    Trace.TraceInformation("Deleting log files", Me.GetType.Name)
                    ' Only the files listed before the archive was created are deleted, and only
                    ' after the upload has succeeded.
                    For Each LogFile In LogFiles
                        LogFile.Delete()
                    Next
                    Return True
                End If
            End If
        Finally
            ' Runs on every path, including exceptions, so no archive is left in the temp folder.
            If File.Exists(ZipFileName) Then File.Delete(ZipFileName)
        End Try

        Return False
    End Function

    Private Async Function UploadFile(ByVal FileName As String) As Task(Of Boolean)
        Trace.TraceInformation("Sending data to server...", Me.GetType.Name)
        Using Client As New WebClient
            Dim Response As Byte() = Await Client.UploadFileTaskAsync(New Uri(_serverUri, "upload"), FileName)
            If Response Is Nothing Then
                Return False
            End If

            Trace.TraceInformation(Encoding.ASCII.GetString(Response), Me.GetType.Name)
            Return True
        End Using
    End Function
End Class
End Namespace
