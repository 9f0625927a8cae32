' Registers or unregisters an assembly for COM by running regasm as a child process while the
' assembly is being installed or uninstalled with installer parameters. Install and Uninstall each
' write the parameters into one shared log buffer and call RegisterAssembly with a different
' regasm switch. In their Finally blocks they write the collected text to the event log.
' RegisterAssembly finds regasm from the runtime directory and the targetplatform parameter, and
' builds the assembly path next to the installer assembly. A nonzero regasm exit code raises
' InvalidExitCodeException, which both callers wrap in an InstallException; the other exception
' types carry the missing parameter or the rejected platform.
Imports System.Collections
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.Text

''' <summary>
''' Installs assembly files with Regasm /codebase.
''' </summary>
<RunInstaller(True)>
Public Class RegAsmCodeBaseInstaller
    Inherits System.Configuration.Install.Installer

    ''' <summary>
    ''' The assembly's full name is used as the event log source, and RegisterAssembly registers it
    ''' under the Application log before the first entry is written.
    ''' </summary>
    Private ReadOnly _eventSourceName As String = GetType(RegAsmCodeBaseInstaller).Assembly.FullName
    ''' <summary>
    ''' Shared by Install, Uninstall and RegisterAssembly, so text from every step of one call ends
    ''' up in a single event log entry.
    ''' </summary>
    Private ReadOnly output As New StringBuilder

    ''' <summary>
    ''' Registers the assembly given as a parameter.
    ''' </summary>
    ''' <param name="stateSaver">Saved state.</param>
    <SecurityPermission(SecurityAction.Demand)>
    Public Overrides Sub Install(stateSaver As IDictionary)
        Try
            MyBase.Install(stateSaver)
            output.AppendLine("GarneRia Softawre Oy Ltd. Installer")
            output.AppendLine("Installing assembly with parameters:")
            ' Each installer parameter is echoed into the log, so the entry shows the input that
            ' decided the regasm path and target file.
            For Each key As String In Context.Parameters.Keys
                output.AppendLine($"{key} = {Context.Parameters(key)}")
            Next

            ' The /codebase switch makes regasm record the file location of the assembly in the
            ' registry, so COM clients can load it from its install folder.
            RegisterAssembly("/codebase")

        Catch invalidExitCodeException As InvalidExitCodeException
            ' Only regasm failures are wrapped, and the message names the assemblyToInstall
            ' parameter; the original exception is kept as the inner exception.
            Throw New InstallException($"Registering assembly {Context.Parameters("assemblyToInstall")} failed.", invalidExitCodeException)
        Catch ex As Exception
            output.AppendLine("Unhandled exception occured while committing installation:")
            output.AppendLine(ex.ToString)
            ' A bare Throw rethrows the same exception object, so callers see the original type
            ' and stack trace after the text has been logged.
            Throw
        Finally
            ' Runs on success and on failure, so each Install call writes exactly one event log
            ' entry containing everything appended so far.
            EventLog.WriteEntry(_eventSourceName, output.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Unregisters the assembly given as a parameter.
    ''' </summary>
    ''' <param name="savedState">Saved state.</param>
    <SecurityPermission(SecurityAction.Demand)>
    Public Overrides Sub Uninstall(savedState As IDictionary)
        Try
            MyBase.Uninstall(savedState)
            output.AppendLine("GarneRia Softawre Oy Ltd. Installer")
            output.AppendLine("Uninstalling assembly with parameters:")
            For Each key As String In Context.Parameters.Keys
                output.AppendLine($"{key} = {Context.Parameters(key)}")
            Next

            ' Uses the same path resolution as Install, so /unregister targets the file that
            ' /codebase registered.
            RegisterAssembly("/unregister")

        Catch invalidExitCodeException As InvalidExitCodeException
            Throw New InstallException($"Unregistering assembly {Context.Parameters("assemblyToInstall")} failed.", invalidExitCodeException)
        Catch ex As Exception
            output.AppendLine("Unhandled exception occured while installing:")
            output.AppendLine(ex.ToString)
            Throw
        Finally
            EventLog.WriteEntry(_eventSourceName, output.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Executes Regasm on assembly supplied as a parameter to the installutil.
    ''' </summary>
    ''' <param name="argument">Argument to give to the regasm in addition to the assembly file path.</param>
    Private Sub RegisterAssembly(argument As String)
        If Not EventLog.SourceExists(_eventSourceName) Then EventLog.CreateEventSource(_eventSourceName, "Application")

        If Context.Parameters.ContainsKey("assemblyToInstall") Then
            Dim currentSystemversion = RuntimeEnvironment.GetSystemVersion
            ' For a runtime directory of the form root\Framework\ver\, the trailing separator
            ' makes "..\.." climb two levels, so frameworkDirectory becomes root and the regasm
            ' paths become root\FrameWork64\ver\regasm.exe and root\FrameWork\ver\regasm.exe.
            Dim frameworkDirectory = Path.GetFullPath(Path.Combine(RuntimeEnvironment.GetRuntimeDirectory(), "..\.."))
            Dim delimiter = Path.DirectorySeparatorChar
            Dim regasmExe64Path = frameworkDirectory & delimiter & "FrameWork64" & delimiter & currentSystemversion & delimiter & "regasm.exe"
            Dim regasmExe86Path = frameworkDirectory & delimiter & "FrameWork" & delimiter & currentSystemversion & delimiter & "regasm.exe"
            ' With no targetplatform parameter this stays empty, falls into Case Else, and raises
            ' InvalidPlatformException with an empty platform.
            Dim targetPlatform As String = String.Empty
            If Context.Parameters.ContainsKey("targetplatform") Then
                targetPlatform = Context.Parameters("targetplatform")
                output.AppendLine($"targetplatform =  {targetPlatform}")
            End If
            Dim regasmPath As String

            Select Case targetPlatform
                Case "x86"
                    regasmPath = regasmExe86Path
                Case "x64"
                    regasmPath = regasmExe64Path
                Case Else
                    Throw New InvalidPlatformException(targetPlatform)
            End Select

            If File.Exists(regasmPath) Then
                ' Example: assemblypath C:\App\Setup.dll and assemblyToInstall sub\\Lib.dll become
                ' sub\Lib.dll, then \sub\Lib.dll, then C:\App\sub\Lib.dll.
                Dim assemblyDirectoryPath = Path.GetDirectoryName(Context.Parameters("assemblypath"))
                Dim assemblyFilePath As String = Context.Parameters("assemblyToInstall")
                If assemblyFilePath.Contains("\\") Then assemblyFilePath = assemblyFilePath.Replace("\\", "\") 'For some reason the passed file path parameter contains \\ instead of \ and cannot be matched in the file system
                ' Path.GetDirectoryName returns no trailing separator, so one is added here before
                ' the two parts are joined by plain concatenation.
                If Not assemblyFilePath.StartsWith(Path.DirectorySeparatorChar) Then assemblyFilePath = Path.DirectorySeparatorChar & assemblyFilePath
                assemblyFilePath = assemblyDirectoryPath & assemblyFilePath
                If File.Exists(assemblyFilePath) Then
                    output.AppendLine($"Registering assembly using argument ""{argument}""")
                    Dim registerArguments As String = $"{argument} ""{assemblyFilePath}"""
                    output.AppendLine($"Going to execute command ""{regasmPath} {registerArguments}""")
                    ' UseShellExecute must be False for standard output and error to be
                    ' redirected; CreateNoWindow keeps regasm from opening a console.
                    Using registerProcess As Process = Diagnostics.Process.Start(New ProcessStartInfo(regasmPath, registerArguments) With {.CreateNoWindow = True, .RedirectStandardOutput = True, .RedirectStandardError = True, .UseShellExecute = False})
                    Dim timeoutSeconds = 10
                    ' The wait is capped at 10 × 1000 = 10000 milliseconds; both outcomes are only
                    ' logged.
                    If registerProcess.WaitForExit(timeoutSeconds * 1000) Then
                        output.AppendLine($"Registering process exited with code {registerProcess.ExitCode}")
                    Else
                        output.AppendLine($"Registering process took longer than {timeoutSeconds} seconds")
                    End If

                    ' Reads the rest of each redirected stream, so regasm messages are added to
                    ' the log before any exit code check can throw.
                    Dim registerProcessOuputLine As String = registerProcess.StandardOutput.ReadToEnd
                    If Not String.IsNullOrEmpty(registerProcessOuputLine) Then
                        output.AppendLine("RegAsm output:")
                        output.AppendLine(registerProcessOuputLine)
                    End If

                    Dim registerProcessErrorLine As String = registerProcess.StandardError.ReadToEnd
                    If Not String.IsNullOrEmpty(registerProcessErrorLine) Then
                        output.AppendLine("RegAsm errors:")
                        output.AppendLine(registerProcessErrorLine)
                    End If

                    ' Any nonzero exit code is treated as failure; the exception carries the
                    ' executable path and the code for the InstallException message built by the
                    ' caller.
                    If registerProcess.ExitCode <> 0 Then
                        Throw New InvalidExitCodeException(registerProcess.StartInfo.FileName, registerProcess.ExitCode)
                    End If
                    End Using

                Else
                    Throw New System.IO.FileNotFoundException($"File not found: {assemblyFilePath}", assemblyFilePath)
                End If
            Else
                Throw New System.IO.FileNotFoundException(regasmPath)
            End If
        Else
            ' Raised when assemblyToInstall is absent, before any path is built or any process is
            ' started.
            Throw New parameterNotDefinedException("assemblyToInstall")
        End If
    End Sub
End Class

''' <summary>
''' Base type for this installer's own errors; the SerializationInfo constructor lets instances be
''' serialized together with the Serializable attribute.
''' </summary>
<Serializable>
Public Class InstallerException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Public Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable>
Public Class parameterNotDefinedException
    Inherits InstallerException

    ''' <summary>
    ''' Set only by the single-argument constructor; the other constructors leave it Nothing.
    ''' </summary>
    Public ReadOnly Property ParameterName As String

    Public Sub New(parameterName As String)
        MyBase.New($"Parameter {parameterName} is not defined.")
        Me.ParameterName = parameterName
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Public Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable>
Public Class InvalidExitCodeException
    Inherits InstallerException

    ''' <summary>
    ''' Both properties are set only by the (executable, exitCode) constructor, so other
    ''' construction paths leave ExitCode at 0 and Executable at Nothing.
    ''' </summary>
    Public ReadOnly Property ExitCode As Integer
    Public ReadOnly Property Executable As String

    Public Sub New(executable As String, exitCode As Integer)
        MyBase.New($"{executable} exited with exit code {exitCode}")
        Me.Executable = executable
        Me.ExitCode = exitCode
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Public Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable>
Public Class InvalidPlatformException
    Inherits InstallerException

    ''' <summary>
    ''' Holds the rejected targetplatform value, which is empty when the parameter was not supplied.
    ''' </summary>
    Public ReadOnly Property Platform As String

    Public Sub New(platform As String)
        MyBase.New($"Invalid platform: {platform}")
        Me.Platform = platform
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Public Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
