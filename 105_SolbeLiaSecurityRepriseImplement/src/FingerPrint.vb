Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Win32

Namespace Global.SolbeLia.Security

    ''' <summary>
    ''' This machine's fingerprint: the SHA-1 of the operating system's machine id (MachineGuid on
    ''' Windows, /etc/machine-id elsewhere), as 40 upper-case hex digits. The machine name stands
    ''' in when neither id can be read.
    ''' </summary>
    Public NotInheritable Class FingerPrint

        Private Sub New()
        End Sub

        Public Shared Function Value() As String
            Dim machineId As String = TryCast(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Cryptography", "MachineGuid", Nothing), String)
            If String.IsNullOrEmpty(machineId) AndAlso File.Exists("/etc/machine-id") Then machineId = File.ReadAllText("/etc/machine-id").Trim()
            If String.IsNullOrEmpty(machineId) Then machineId = Environment.MachineName
            Using sha As SHA1 = SHA1.Create()
                Return BitConverter.ToString(sha.ComputeHash(Encoding.ASCII.GetBytes(machineId))).Replace("-", String.Empty)
            End Using
        End Function

    End Class

End Namespace
