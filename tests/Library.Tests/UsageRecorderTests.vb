Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Microsoft.Win32
Imports SolbeLia.Library
Imports Xunit

Public Class UsageRecorderTests

    ''' <summary>
    ''' Upload stand-in: accepts one POST on 127.0.0.1 and keeps the body of the first file part.
    ''' </summary>
    Private NotInheritable Class UploadStandIn
        Implements IDisposable

        Private ReadOnly _listener As New HttpListener()
        Public ReadOnly Property Address As String
        Public Property Path As String
        Public Property Received As Byte()
        ''' <summary>Runs after the upload is read and before the reply is sent.</summary>
        Public Property BeforeReply As Action

        Public Sub New()
            Dim probe As New TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Dim port = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            Address = $"http://127.0.0.1:{port}/"
            _listener.Prefixes.Add(Address)
            _listener.Start()
        End Sub

        Public Function ReceiveOne() As Tasks.Task
            Return Tasks.Task.Run(Sub()
                                Dim context = _listener.GetContext()
                                Path = context.Request.Url.AbsolutePath
                                Using ms As New MemoryStream()
                                    context.Request.InputStream.CopyTo(ms)
                                    Received = ExtractFilePart(ms.ToArray(), context.Request.ContentType)
                                End Using
                                BeforeReply?.Invoke()
                                Dim reply = Text.Encoding.ASCII.GetBytes("OK")
                                context.Response.OutputStream.Write(reply, 0, reply.Length)
                                context.Response.Close()
                            End Sub)
        End Function

        Private Shared Function ExtractFilePart(body As Byte(), contentType As String) As Byte()
            Dim boundary = Text.Encoding.ASCII.GetBytes("--" & contentType.Substring(contentType.IndexOf("boundary=") + 9))
            Dim headerEnd = IndexOf(body, Text.Encoding.ASCII.GetBytes(vbCrLf & vbCrLf), 0) + 4
            Dim partEnd = IndexOf(body, boundary, headerEnd) - 2
            Dim result(partEnd - headerEnd - 1) As Byte
            Array.Copy(body, headerEnd, result, 0, result.Length)
            Return result
        End Function

        Private Shared Function IndexOf(data As Byte(), pattern As Byte(), start As Integer) As Integer
            For i = start To data.Length - pattern.Length
                Dim match = True
                For j = 0 To pattern.Length - 1
                    If data(i + j) <> pattern(j) Then match = False : Exit For
                Next
                If match Then Return i
            Next
            Return -1
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _listener.Close()
        End Sub
    End Class

    <Fact>
    Public Sub RecordedUsageArrivesZippedAtTheUploadAddress()
        Dim keyName = $"Software\SolbeLiaTests\UsageRecorder{Guid.NewGuid():N}"
        Dim logFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Using server As New UploadStandIn()
            Try
                Using key = Registry.CurrentUser.CreateSubKey(keyName)
                    key.SetValue("UsageServerUri", server.Address)
                    key.SetValue("LogPath", logFolder)
                End Using

                Dim recorder As New UsageRecorder()
                recorder.Initialize(keyName, New ApplicationServices.AssemblyInfo(GetType(UsageRecorderTests).Assembly))
                recorder.BeginSession("TestApplication", "TestEntry", "1.0")
                recorder.RecordEvent("event-42", "Clicked", "content")
                Using recorder.EnterState("state-7", "Editing")
                End Using
                recorder.EndSession()

                Dim received = server.ReceiveOne()
                Assert.True(recorder.SendUsageToServer().GetAwaiter().GetResult())
                received.GetAwaiter().GetResult()

                Assert.Equal("/upload", server.Path)
                Using zip As New ZipArchive(New MemoryStream(server.Received))
                    Dim entry = Assert.Single(zip.Entries)
                    Using reader As New StreamReader(entry.Open())
                        Dim log = reader.ReadToEnd()
                        Assert.Contains("ApplicationId=""TestApplication""", log)
                        Assert.Contains("Id=""event-42""", log)
                        Assert.Contains("Id=""state-7""", log)
                        Assert.DoesNotContain("$$end$$", log)
                    End Using
                End Using
                Assert.Empty(Directory.GetFiles(logFolder))
            Finally
                Registry.CurrentUser.DeleteSubKeyTree(keyName, False)
                If Directory.Exists(logFolder) Then Directory.Delete(logFolder, True)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A session that ends while the logs are being uploaded was not in the archive: its log stays
    ''' for the next send, and only the sent log is deleted.
    ''' </summary>
    <Fact>
    Public Sub LogWrittenDuringTheUploadIsKept()
        Dim keyName = $"Software\SolbeLiaTests\UsageRecorder{Guid.NewGuid():N}"
        Dim logFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Using server As New UploadStandIn()
            Try
                Using key = Registry.CurrentUser.CreateSubKey(keyName)
                    key.SetValue("UsageServerUri", server.Address)
                    key.SetValue("LogPath", logFolder)
                End Using

                Dim info As New ApplicationServices.AssemblyInfo(GetType(UsageRecorderTests).Assembly)
                Dim recorder As New UsageRecorder()
                recorder.Initialize(keyName, info)
                recorder.BeginSession("FirstApplication")
                recorder.EndSession()
                Dim sentLog = Assert.Single(Directory.GetFiles(logFolder))

                server.BeforeReply = Sub()
                                         Dim other As New UsageRecorder()
                                         other.Initialize(keyName, info)
                                         other.BeginSession("SecondApplication")
                                         other.EndSession()
                                     End Sub
                Dim received = server.ReceiveOne()
                Assert.True(recorder.SendUsageToServer().GetAwaiter().GetResult())
                received.GetAwaiter().GetResult()

                Dim keptLog = Assert.Single(Directory.GetFiles(logFolder))
                Assert.NotEqual(sentLog, keptLog)
                Assert.Contains("ApplicationId=""SecondApplication""", File.ReadAllText(keptLog))
            Finally
                Registry.CurrentUser.DeleteSubKeyTree(keyName, False)
                If Directory.Exists(logFolder) Then Directory.Delete(logFolder, True)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A recorded exception keeps its type name and its message in the session log.
    ''' </summary>
    <Fact>
    Public Sub RecordedExceptionKeepsItsMessage()
        Dim keyName = $"Software\SolbeLiaTests\UsageRecorder{Guid.NewGuid():N}"
        Dim logFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Try
            Using key = Registry.CurrentUser.CreateSubKey(keyName)
                key.SetValue("LogPath", logFolder)
            End Using

            Dim recorder As New UsageRecorder()
            recorder.Initialize(keyName, New ApplicationServices.AssemblyInfo(GetType(UsageRecorderTests).Assembly))
            recorder.BeginSession("TestApplication")
            recorder.RecordException(New InvalidOperationException("The disk is full."))
            recorder.EndSession()

            Dim log = File.ReadAllText(Assert.Single(Directory.GetFiles(logFolder)))
            Assert.Contains("ExceptionTypeName=""InvalidOperationException"" Message=""The disk is full.""", log)
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(keyName, False)
            If Directory.Exists(logFolder) Then Directory.Delete(logFolder, True)
        End Try
    End Sub

    <Fact>
    Public Sub NothingIsSentWhenRecordingIsDisabled()
        Dim keyName = $"Software\SolbeLiaTests\UsageRecorder{Guid.NewGuid():N}"
        Dim logFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Try
            Using key = Registry.CurrentUser.CreateSubKey(keyName)
                key.SetValue("RecordUsageData", "False")
                key.SetValue("UsageServerUri", "http://127.0.0.1:9/")
                key.SetValue("LogPath", logFolder)
            End Using

            Dim recorder As New UsageRecorder()
            recorder.Initialize(keyName, New ApplicationServices.AssemblyInfo(GetType(UsageRecorderTests).Assembly))
            recorder.BeginSession("TestApplication")
            recorder.RecordEvent("event-1")
            recorder.EndSession()

            Assert.Empty(Directory.GetFiles(logFolder))
            Assert.False(recorder.SendUsageToServer().GetAwaiter().GetResult())
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(keyName, False)
            If Directory.Exists(logFolder) Then Directory.Delete(logFolder, True)
        End Try
    End Sub

End Class
