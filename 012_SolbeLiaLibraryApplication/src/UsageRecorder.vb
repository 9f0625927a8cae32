Imports System.IO
Imports System.Net
Imports System.IO.Compression
Imports System.Threading.Tasks
Imports Newtonsoft.Json

Namespace SolbeLia.Library.Application

    Partial Public Class UsageRecorder

        ''' <summary>
        ''' Uploads the log files to the instructed URI.
        ''' </summary>
        ''' <returns>True if the file is uploaded and the log files are removed, otherwise False.</returns>
        ''' <remarks></remarks>
        Public Async Function Send() As Task(Of Boolean)

            Trace.TraceInformation("Starting to send usage data to server...", Me.GetType().Name)

            'Generate an archive.
            Dim logDirectory As DirectoryInfo = New DirectoryInfo(Me._logPath)
            ' Only top-level files are counted. With none, no archive is made and False is
            ' returned.
            If logDirectory.GetFiles().Length = 0 Then
                Trace.TraceInformation("No log files to send.", Me.GetType().Name)
                Return False
            End If
            Trace.TraceInformation("Creating zip archive...", Me.GetType().Name)
            Dim _temp As String = Path.GetTempPath()
            ' A GUID name in the temp folder keeps concurrent sends apart. GetTempPath ends with a
            ' separator, so plain concatenation forms a valid path.
            Dim _zip As String = String.Format("{0}{1}.zip", _temp, Guid.NewGuid())

            'Use a Try-Finally in case anything bad happens when uploading the file.
            Try
                ' The archive also includes subdirectories, but only top-level files are deleted
                ' later.
                Dim archivedFiles As FileInfo() = logDirectory.GetFiles()
                ZipFile.CreateFromDirectory(Me._logPath, _zip)

                'Make sure the file is actually there before trying to send it.
                If File.Exists(_zip) Then

                    'Upload the file.
                    If Await Me.UploadFile(_zip) Then

                        ' Delete the log files, since they're now saved on the server.
                        Trace.TraceInformation("Deleting log files", Me.GetType().Name)
                        ' Only the files listed before the archive was made are deleted, so files
                        ' written after that are kept for the next send.
                        For Each file In archivedFiles
                            file.Delete()
                        Next
                        Return True
                    End If
                End If

            Finally

                'Delete the zip archive.
                If File.Exists(_zip) Then
                    ' This runs after success, failure or an exception, so the temporary archive
                    ' is removed in each case.
                    File.Delete(_zip)
                End If

            End Try

            ' Reached when the archive is missing or the upload returns False.
            Return False

        End Function

        Private Async Function UploadFile(filePath As String) As Task(Of Boolean)

            Trace.TraceInformation("Sending data to server...", Me.GetType().Name)

            'Create a new web client and POST the archive to the API URI endpoint.
            Using _client As New WebClient()

                ' The request is sent as a POST with the file as multipart content. "upload" is
                ' resolved relative to _serverUri, so it replaces the last path segment unless
                ' _serverUri ends with "/". Network errors throw here rather than returning False.
                Dim response = Await (_client.UploadFileTaskAsync(New Uri(Me._serverUri, "upload"), filePath))

                'Do something with the response.
                If response Is Nothing Then
                    Return False
                End If

                ' Any response that is not Nothing counts as success. The body is decoded as ASCII
                ' only for the trace.
                Dim responseBody As String = Text.Encoding.ASCII.GetString(response)
                Trace.TraceInformation(responseBody, Me.GetType().Name)
                Return True
            End Using

        End Function

    End Class

End Namespace
