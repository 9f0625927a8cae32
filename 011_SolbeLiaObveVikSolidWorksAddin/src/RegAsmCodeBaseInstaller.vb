' Registers the assembly that contains this installer for COM by running regasm.exe. It runs with
' /codebase on Commit and with /unregister on Uninstall and Rollback. The RunInstaller attribute
' lets setup tools find the class. Install only calls the base class, so registration waits until
' the whole install has committed. RegisterAssembly picks a 32- or 64-bit regasm for the current
' runtime version, writes each step to the Application event log, and waits a bounded time for
' regasm to finish.
Option Strict On
Imports Microsoft.Win32
Imports System.IO
Imports System.Runtime.InteropServices

<Obsolete("Use Library.Installer project instead of including this in your project.")> _
<System.ComponentModel.RunInstaller(True)> Public Class RegAsmCodeBaseInstaller
    Inherits System.Configuration.Install.Installer

    Private components As System.ComponentModel.IContainer

    'Installer class that calls regasm.exe /codebase when the user installs the assembly.
    Public Sub New()
        MyBase.New()
    End Sub

    'Installer overrides - do the work in |Commit|.
    <System.Security.Permissions.SecurityPermission( _
       System.Security.Permissions.SecurityAction.Demand)> _
    Public Overrides Sub Commit(ByVal savedState As System.Collections.IDictionary)
        MyBase.Commit(savedState)
        ' The base Commit runs first. /codebase writes the assembly's file path into the registry,
        ' so COM can load it from the install folder.
        RegisterAssembly("/codebase")
    End Sub

    <System.Security.Permissions.SecurityPermission( _
       System.Security.Permissions.SecurityAction.Demand)> _
    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)

        MyBase.Install(stateSaver)


    End Sub
    <System.Security.Permissions.SecurityPermission( _
       System.Security.Permissions.SecurityAction.Demand)> _
    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
        MyBase.Uninstall(savedState)
        ' Unregistering comes after the base uninstall, which uses the same regasm lookup as
        ' registration.
        RegisterAssembly("/unregister")
    End Sub
    <System.Security.Permissions.SecurityPermission( _
       System.Security.Permissions.SecurityAction.Demand)> _
    Public Overrides Sub Rollback(ByVal savedState As System.Collections.IDictionary)
        MyBase.Rollback(savedState)
        ' Undoes registration when setup fails after this installer has run.
        RegisterAssembly("/unregister")
    End Sub

#Region "Private Methods"
    Private Sub RegisterAssembly(ByVal argument As String)
        ' The event source is created on first use under the Application log. Every later entry in
        ' this method uses it.
        If Not EventLog.SourceExists("ObveVik") Then
            EventLog.CreateEventSource("ObveVik", "Application")
        End If
        EventLog.WriteEntry("ObveVik", String.Format("Registering assembly using argument ""{0}""", argument))


        Dim regasm_x64 As String
        Dim regasm_x86 As String
        Dim regasmPath As String
        Dim runtimeVersion As String = RuntimeEnvironment.GetSystemVersion()
        Dim windowsPath As String = RuntimeEnvironment.GetRuntimeDirectory()
        ' The runtime directory is, for example, C:\Windows\Microsoft.NET\Framework64\<version>\.
        ' Going up two levels gives C:\Windows\Microsoft.NET, the parent of both the Framework and
        ' Framework64 folders.
        Dim lookInPath As String = Path.GetFullPath(Path.Combine(windowsPath, "..\.."))
        Dim separatorChar As Char = Path.DirectorySeparatorChar
        regasm_x64 = lookInPath + separatorChar + "FrameWork64" + separatorChar + runtimeVersion + separatorChar + "regasm.exe"
        regasm_x86 = lookInPath + separatorChar + "FrameWork" + separatorChar + runtimeVersion + separatorChar + "regasm.exe"
        ' If no installPlatform parameter is passed, x86 is used. Any value other than x86 or x64
        ' leaves regasmPath empty, so the File.Exists check below logs a failure and stops.
        Dim installPlatform As String = "x86"
        If Context.Parameters.ContainsKey("installPlatform") Then
            installPlatform = Context.Parameters("installPlatform")
            EventLog.WriteEntry("ObveVik", String.Format("Found installPlatform {0}", installPlatform))
        End If
        regasmPath = String.Empty
        Select Case installPlatform
            Case "x86"
                regasmPath = regasm_x86
            Case "x64"
                regasmPath = regasm_x64
        End Select

        If Not File.Exists(regasmPath) Then
            EventLog.WriteEntry("ObveVik", String.Format("Failed to register assembly, file not found: ""{0}""", regasmPath))
            Exit Sub
        End If

        ' This is the file regasm registers: the assembly that holds this installer class.
        Dim assemblyPath As String = GetType(RegAsmCodeBaseInstaller).Assembly.Location
        If Not File.Exists(assemblyPath) Then
            EventLog.WriteEntry("ObveVik", String.Format("Failed to register assembly, file not found: ""{0}""", assemblyPath))
            Exit Sub
        End If

        ' The assembly path is quoted so folders with spaces stay one argument, for example:
        ' /codebase "C:\Program Files\App\addin.dll".
        Dim commandLine As String = String.Format("{0} ""{1}""", argument, assemblyPath)
        EventLog.WriteEntry("ObveVik", String.Format("Going to execute command ""{0} {1}""", regasmPath, commandLine))

        Dim startInfo As New ProcessStartInfo(regasmPath, commandLine)
        Using proc As Process = Process.Start(startInfo)
        Dim maxSeconds As Integer = 10

        ' Waits at most 10 × 1000 = 10000 ms. The exit code is only logged, so a nonzero code does
        ' not fail the install step.
        If proc.WaitForExit(maxSeconds * 1000) Then
            EventLog.WriteEntry("ObveVik", String.Format("Registering process exited with code {0}", proc.ExitCode))
        Else
            EventLog.WriteEntry("ObveVik", String.Format("Registering process took longer than {0} seconds", maxSeconds))
        End If
        End Using
    End Sub
    ''' <summary>
    ''' Copies ActivationKey to ActivationKeyBackup under the current user's key, but only when
    ''' ActivationKey has a non-empty value. Any exception is caught and ignored, so the caller
    ''' never sees a failure.
    ''' </summary>
    Private Sub BackUpValue()
        Try
            Dim Path As String = "HKEY_CURRENT_USER\SOFTWARE\GarneRia Software\ObveVik\Security"

            Dim Value As String = CStr(Registry.GetValue(Path, "ActivationKey", ""))

            If Not String.IsNullOrEmpty(Value) Then
                Registry.SetValue(Path, "ActivationKeyBackup", Value, RegistryValueKind.String)
            End If
        Catch ex As Exception
        End Try

    End Sub
#End Region
End Class
