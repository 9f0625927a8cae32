Imports System.IO
Imports Microsoft.Win32
Imports SolbeLia.Library.Application
Imports Xunit

Public Class UsageProxyTests

    ''' <summary>
    ''' The library's usage proxy records into the shared UsageRecorder: a session under the
    ''' library's id, with the events of the activation screen, ends up in the log folder that
    ''' SendUsageToServer zips and uploads.
    ''' </summary>
    <Fact>
    Public Sub LibraryUsageSessionIsWrittenToTheLogFolder()
        Dim keyName = $"Software\SolbeLiaTests\UsageRecorder{Guid.NewGuid():N}"
        Dim logFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Try
            Using key = Registry.CurrentUser.CreateSubKey(keyName)
                key.SetValue("LogPath", logFolder)
            End Using
            UsageProxy.Library.UsageRecorder.Initialize(keyName, New ApplicationServices.AssemblyInfo(GetType(UsageProxyTests).Assembly))
            UsageProxy.Library.BeginSession()
            UsageProxy.Library.ActivateLicenseMode.ActivateLicense("from test")
            UsageProxy.Library.EndSession()

            Dim log = File.ReadAllText(Assert.Single(Directory.GetFiles(logFolder, "*.log.xml")))
            Assert.Contains("ApplicationId=""8d09bfbe-deea-4c0c-b8bd-82508a6bdc51""", log)
            Assert.Contains("Id=""493e41c0-f640-45f9-9aa4-dd96c2f227e8""", log)
            Assert.Contains("Message=""from test""", log)
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(keyName, False)
            If Directory.Exists(logFolder) Then Directory.Delete(logFolder, True)
        End Try
    End Sub

End Class
