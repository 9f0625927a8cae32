Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports SolbeLia.Security.ServiceManager.LicenseController
Imports Xunit

' The tests share the licence directory, the registry and the stand-ins' ports: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The settings of the licence tools live under HKEY_LOCAL_MACHINE; Mono keeps that hive in
''' MONO_REGISTRY_PATH, here a folder beside the tests, set before the registry is first opened.
''' </summary>
Friend Module TestEnvironment

    Private ReadOnly RegistryPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "registry")

    Sub Prepare()
        If Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH") <> RegistryPath Then
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", RegistryPath)
        End If
    End Sub

    Function FreePrefix() As String
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return $"http://127.0.0.1:{port}/"
    End Function

End Module

''' <summary>
''' One activation key's files in the license manager's licence directory; they go at the end.
''' </summary>
Friend NotInheritable Class LicenceKeyFiles
    Implements IDisposable

    Public ReadOnly Key As String = "TEST" & Guid.NewGuid().ToString("N").ToUpperInvariant()
    Public ReadOnly Directory As String = New LicenseFilesPresenter("http://127.0.0.1:9/").WorkingDirectory

    Public ReadOnly Property LicenseFilePath As String
        Get
            Return Path.Combine(Directory, Key & ".lic")
        End Get
    End Property

    ''' <summary>
    ''' Writes an RLM licence file served on the given ports under the key's name.
    ''' </summary>
    Public Function WriteLicenseFile(serverPort As Integer, isvPort As Integer) As String
        IO.Directory.CreateDirectory(Directory)
        Dim contents = String.Format("HOST localhost 0011aabbccdd {0}{2}ISV garneria port={1}{2}LICENSE garneria obvevik 6.0 31-dec-2030 5 sig=""0""{2}", serverPort, isvPort, vbLf)
        File.WriteAllText(LicenseFilePath, contents)
        Return contents
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If IO.Directory.Exists(Directory) Then
            For Each file In IO.Directory.GetFiles(Directory, Key & ".*")
                IO.File.Delete(file)
            Next
        End If
    End Sub
End Class
