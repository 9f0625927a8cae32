' Registers a .NET assembly for COM by running the regasm tool and records the outcome in the
' Windows Application event log. All steps append their messages to one shared text buffer.
' Install makes sure the event source exists and then writes the whole buffer as a single log
' entry. RegisterAssembly chooses the 32-bit or 64-bit regasm from the running runtime's install
' folders, runs it, and turns any failure into an exception.
Option Explicit On
Option Infer Off

Imports System.Configuration.Install
Imports System.Diagnostics

Public Class Main
    ''' <summary>
    ''' The event source is named after the full name of the assembly that contains
    ''' RegAsmCodeBaseInstaller.
    ''' </summary>
    Private Shared _eventSourceName As String = GetType(RegAsmCodeBaseInstaller).Assembly.FullName
    ''' <summary>
    ''' The buffer is shared by every call and is not cleared in this class, so later calls add to
    ''' earlier text.
    ''' </summary>
    Private Shared output As New System.Text.StringBuilder

    Public Shared Function Install() As Integer
        'Add eventsource so we can write to the eventlog
        If Not EventLog.SourceExists(_eventSourceName) Then
            EventLog.CreateEventSource(_eventSourceName, "Application")
        End If
        ' The entry type stays Information unless the Catch sets it to Error.
        Dim wType As EventLogEntryType = EventLogEntryType.Information

        Try

        Catch ex As Exception
            output.AppendLine("Install failed: exception occured.")
            output.AppendLine(ex.Message)
            wType = EventLogEntryType.[Error]
        Finally
            ' Finally writes the entry whether or not an exception was caught.
            EventLog.WriteEntry(_eventSourceName, output.ToString, wType)
        End Try
        'Return 0 in order NOT to "BREAK" the MSI package....
        Return 0
    End Function

    Private Shared Sub RegisterAssembly(targetPlatform As String, assemblyToInstall As String, argument As String)
        Dim frameworkVersion As String = System.Runtime.InteropServices.RuntimeEnvironment.GetSystemVersion()
        Dim platformPath = System.Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory()
        ' The runtime directory ends with a separator, so going up two levels from
        ' "...\Microsoft.NET\Framework64\v4.0.30319\" gives "...\Microsoft.NET".
        Dim platformRoot As String = IO.Path.GetFullPath(IO.Path.Combine(platformPath, "..\.."))

        Dim s As Char = System.IO.Path.DirectorySeparatorChar

        ' Both paths are built no matter how many bits the current process has, so either regasm
        ' can be chosen.
        Dim regAsm64 As String = platformRoot & s & "FrameWork64" & s & frameworkVersion & s & "regasm.exe"
        Dim regAsm As String = platformRoot & s & "FrameWork" & s & frameworkVersion & s & "regasm.exe"

        output.AppendLine(String.Format("targetplatform =  {0}", targetPlatform))

        Dim arguments As String
        Dim regAsmPath As String = String.Empty

        Select Case targetPlatform
            Case "x86"
                regAsmPath = regAsm
            Case "x64"
                regAsmPath = regAsm64
            Case Else
                Throw New InvalidPlatformException(targetPlatform)
        End Select

        If IO.File.Exists(regAsmPath) Then
            If IO.File.Exists(assemblyToInstall) Then
                output.AppendLine(String.Format("Registering assembly using argument ""{0}""", argument))
                ' The argument is a regasm switch name without its slash; "codebase" gives
                ' /codebase "path".
                arguments = String.Format("/{0} ""{1}""", argument, assemblyToInstall)

                output.AppendLine(String.Format("Going to execute command ""{0} {1}""", regAsmPath, arguments))

                Dim startInfo As New System.Diagnostics.ProcessStartInfo(regAsmPath, arguments)
                startInfo.CreateNoWindow = True
                startInfo.RedirectStandardOutput = True
                startInfo.RedirectStandardError = True
                ' Redirecting standard output and error requires UseShellExecute to be False.
                startInfo.UseShellExecute = False

                Using proces As System.Diagnostics.Process = System.Diagnostics.Process.Start(startInfo)

                Dim timeout = 10

                ' The timeout is in seconds and WaitForExit takes milliseconds, so 10 becomes
                ' 10000.
                If proces.WaitForExit(timeout * 1000) Then
                    output.AppendLine(String.Format("Registering process exited with code {0}", proces.ExitCode))
                Else
                    output.AppendLine(String.Format("Registering process took longer than {0} seconds", timeout))
                End If

                Dim regAsmOutput As String = proces.StandardOutput.ReadToEnd()
                If Not String.IsNullOrEmpty(regAsmOutput) Then
                    output.AppendLine("RegAsm output:")
                    output.AppendLine(regAsmOutput)
                End If

                Dim errors As String = proces.StandardError.ReadToEnd()
                If Not String.IsNullOrEmpty(errors) Then
                    output.AppendLine("RegAsm errors:")
                    output.AppendLine(errors)
                End If

                ' A non-zero exit code becomes an exception after regasm's output has already been
                ' written to the buffer.
                If proces.ExitCode <> 0 Then
                    Throw New InvalidExitCodeException(proces.StartInfo.FileName, proces.ExitCode)
                End If
                End Using
            Else
                Throw New IO.FileNotFoundException(String.Format("File not found: {0}", assemblyToInstall), assemblyToInstall)
            End If
        Else
            Throw New IO.FileNotFoundException(regAsmPath)
        End If
    End Sub
End Class
