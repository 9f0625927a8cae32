' Collects the log files into a temporary zip archive, uploads it through UploadFile and, only
' after a successful upload, deletes the log files. SendUsageData returns True only in that case.
' The temporary archive is removed in every case, including when zipping or uploading throws.
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Text
Imports SolbeLia.EnterpriseLibrary
Imports SolbeLia.Library.Common

Namespace SolbeLia.Library.Application
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Records usage.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Partial Public Class UsageRecorder

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Zips the log files, sends them to the server and deletes them when sent.
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        Public Async Function SendUsageData() As Task(Of Boolean)
            Logging.LogInformation("Starting to send usage data to server...", Me.GetType().Name)
            Dim logDirectory As New DirectoryInfo(Me._logPath)
            ' Only the files listed here, before the archive is made, are deleted after the upload.
            Dim logFiles As FileInfo() = logDirectory.GetFiles()
            ' An empty log directory returns False before any archive is made. GetFiles sees only
            ' top-level files, while CreateFromDirectory also packs subfolders.
            If logFiles.Length = 0 Then
                Logging.LogInformation("No log files to send.", Me.GetType().Name)
                Return False
            End If
            Logging.LogVerbose("Creating zip archive...", Me.GetType().Name)
            Dim tempPath As String = Path.GetTempPath()
            ' GetTempPath ends in a separator, so the temp folder and the GUID name join directly;
            ' the archive sits outside the log directory and so never includes itself.
            Dim zipFileName As String = String.Format("{0}{1}.zip", tempPath, Guid.NewGuid())
            Try
                ZipFile.CreateFromDirectory(Me._logPath, zipFileName)
                If File.Exists(zipFileName) Then
                    ' If the upload fails, the logs stay in place for a later attempt.
                    If Await Me.UploadFile(zipFileName) Then
                        Logging.LogVerbose("Deleting log files", Me.GetType().Name)
                        For Each logFile As FileInfo In logFiles
                            logFile.Delete()
                        Next
                        Return True
                    End If
                End If
            Finally
                ' Runs on every return and on exceptions, which still propagate to the caller.
                If File.Exists(zipFileName) Then
                    File.Delete(zipFileName)
                End If
            End Try
            Return False
        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Uploads a file to the server.
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        Private Async Function UploadFile(ByVal fileName As String) As Task(Of Boolean)
            Logging.LogInformation("Sending data to server...", Me.GetType().Name)
            Using client As New WebClient()
                ' The relative "upload" resolves against _serverUri: it is appended when the base
                ' path ends in a slash and otherwise replaces the last path segment. A failed HTTP
                ' request throws a WebException rather than returning False.
                Dim response As Byte() = Await client.UploadFileTaskAsync(New Uri(Me._serverUri, "upload"), fileName)
                If response Is Nothing Then
                    Return False
                End If
                ' The server's reply body is logged as ASCII text.
                Logging.LogVerbose(Encoding.ASCII.GetString(response), Me.GetType().Name)
                Return True
            End Using
        End Function

    End Class

End Namespace
