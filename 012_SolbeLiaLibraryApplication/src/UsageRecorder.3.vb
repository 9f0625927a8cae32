' Uploads the recorder's log files and clears them once the server accepts them. SendAsync returns
' False at once when the log directory has no top-level files. Otherwise it zips the whole
' directory into a uniquely named archive in the temp folder and passes it to UploadFile. It
' deletes the listed logs only after a successful upload and removes the archive on every exit.
' UploadFile posts the archive with WebClient to the 'upload' path resolved against the server
' URI, and treats any non-null response as success.
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Windows

Namespace SolbeLia.Library.Application

    Partial Public Class UsageRecorder

#Region " Public Method "

        Public Async Function SendAsync() As Task(Of Boolean)

            Trace.TraceInformation("Starting to send usage data to server...", Me.GetType.Name)

            Dim recorderDirectory As New DirectoryInfo(_logPath)

            If recorderDirectory.GetFiles.Length = 0 Then

                Trace.TraceInformation("No log files to send.", Me.GetType.Name)

                Return False

            End If

            Trace.TraceInformation("Creating zip archive...", Me.GetType.Name)

            Dim tempPath As String = Path.GetTempPath()
            Dim logPath As String = String.Format("{0}{1}.zip", tempPath, Guid.NewGuid)

            Try

                ' Files listed before zipping are the ones the archive holds.
                Dim sentFiles As FileInfo() = recorderDirectory.GetFiles

                ZipFile.CreateFromDirectory(_logPath, logPath)

                If File.Exists(logPath) Then

                    If Await UploadFile(logPath) Then

                        'delete client logs we just sent.
                        Trace.TraceInformation("Deleting log files", Me.GetType.Name)
                        For Each logFile In sentFiles
                            logFile.Delete()
                        Next

                        Return True

                    End If

                End If

            Finally

                ' Runs on every exit, including exceptions from zipping or uploading, which still
                ' propagate.
                If File.Exists(logPath) Then File.Delete(logPath)

            End Try

            Return False

        End Function

#End Region

#Region " Private Method "

        Private Async Function UploadFile(filePath As String) As Task(Of Boolean)

            Trace.TraceInformation("Sending data to server...", Me.GetType.Name)

            Using webClient As New WebClient

                ' Relative resolution: a server path '/logs/' gives '/logs/upload', but '/logs'
                ' gives '/upload'.
                Dim responseArray As Byte() = Await webClient.UploadFileTaskAsync(New Uri(_serverUri, "upload"), filePath)

                If responseArray Is Nothing Then Return False

                Dim result As String = Text.Encoding.ASCII.GetString(responseArray)

                Trace.TraceInformation(result, Me.GetType.Name)

                Return True

            End Using

        End Function

#End Region

    End Class

End Namespace
