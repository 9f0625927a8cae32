Imports System.IO
Imports ActivationService
Imports Xunit

''' <summary>
''' 115, the command-line activator, run as its own process as a user would start it.
''' </summary>
Public Class LicenseActivatorTests

    Private Shared Function Run(arguments As String, ByRef output As String) As Integer
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SolbeLia.LicenseActivator.exe")
        Dim start As New ProcessStartInfo("mono", $"""{exe}"" {arguments}") With {
            .UseShellExecute = False,
            .RedirectStandardOutput = True}
        Using process = Diagnostics.Process.Start(start)
            output = process.StandardOutput.ReadToEnd()
            Assert.True(process.WaitForExit(60000))
            Return process.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub ActivationIsRefusedWithExitCode3AndWritesNoLicenseFile()
        Dim directory = Path.GetTempPath().TrimEnd(Path.DirectorySeparatorChar)
        Dim fileName = Guid.NewGuid().ToString("N") & ".lic"
        Using service As New RefusingActivationService(FreePrefix())
            service.Start()
            Dim output As String = Nothing

            Dim exitCode = Run($"-a ABCD-EFGH -h 0011aabbccdd -s {service.Prefix} -d {directory} -v 6.0 -t 30 -f {fileName} -pn ObveVik -pa OV -lt Floating", output)

            Assert.Equal(3, exitCode)
            Assert.Contains(RefusingActivationService.ActivationRefusal, output)
            Assert.False(File.Exists(Path.Combine(directory, fileName)))
            Assert.Equal({"/api/token-auth/", "/api/licenses/activate/"}, service.Requests)
        End Using
    End Sub

    <Fact>
    Public Sub UnreadableVersionEndsWithExitCode2()
        Dim output As String = Nothing

        Dim exitCode = Run("-a ABCD-EFGH -h 0011aabbccdd -s http://127.0.0.1:9/ -d /tmp -v six -t 30 -f x.lic -pn ObveVik -pa OV -lt Floating", output)

        Assert.Equal(2, exitCode)
        Assert.False(String.IsNullOrWhiteSpace(output))
    End Sub

End Class
