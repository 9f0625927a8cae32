' Registers this assembly for COM by running the .NET regasm tool when the installer commits, and
' unregisters it on uninstall or rollback. Install only defers to the base installer.
' RegisterAssembly writes each step to the Application event log under one source, builds the
' 32-bit and 64-bit regasm paths from the running runtime's directory, and picks one from the
' installPlatform parameter. It then waits a bounded time for regasm to finish.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Linq
Imports System.IO
Imports System.Reflection
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System.Windows.Forms


<Obsolete("Use Library.Installer project instead of including this in your project.")> _
<RunInstaller(True)> _
Public Class RegAsmCodeBaseInstaller
	Inherits Installer
	Private components As System.ComponentModel.IContainer

#Region "Installation Events"

	<SecurityPermission(SecurityAction.Demand)> _
	Public Overrides Sub Commit(ByVal savedState As IDictionary)
		MyBase.Commit(savedState)
		' The /codebase switch makes regasm record the assembly's file path in the registry. This
		' runs only after the base commit has completed.
		RegisterAssembly("/codebase")
	End Sub

	<SecurityPermission(SecurityAction.Demand)> _
	Public Overrides Sub Install(ByVal stateSaver As IDictionary)
		MyBase.Install(stateSaver)
	End Sub

	<SecurityPermission(SecurityAction.Demand)> _
	Public Overrides Sub Uninstall(ByVal savedState As IDictionary)
		MyBase.Uninstall(savedState)
		RegisterAssembly("/unregister")
	End Sub

	<SecurityPermission(SecurityAction.Demand)> _
	Public Overrides Sub Rollback(ByVal savedState As IDictionary)
		MyBase.Rollback(savedState)
		RegisterAssembly("/unregister")
	End Sub

#End Region

	Private Sub RegisterAssembly(ByVal argument As String)
		'
		' Make sure that an EventLog has been defined for this source name.
		'
        If Not EventLog.SourceExists("ObveVik") Then
            EventLog.CreateEventSource("ObveVik", "Application")
        End If
        
        EventLog.WriteEntry("ObveVik", String.Format("Registering assembly using argument ""{0}""", argument))

		Dim systemVersion As String = RuntimeEnvironment.GetSystemVersion()

        Dim runtimeDirectory As String = RuntimeEnvironment.GetRuntimeDirectory()
		' For example, a runtime directory of C:\Windows\Microsoft.NET\Framework\<ver>\ goes up
		' two levels to C:\Windows\Microsoft.NET. The regasm paths are then rebuilt under
		' Framework or Framework64.
		Dim windowsDirectory As String = Path.GetFullPath(Path.Combine(runtimeDirectory, "..\.."))
		Dim pathSeparator As Char = Path.DirectorySeparatorChar

		Dim RegAsm64 As String = String.Concat(windowsDirectory, pathSeparator, "FrameWork64", pathSeparator, systemVersion, pathSeparator, "regasm.exe")
		Dim RegAsm32 As String = String.Concat(windowsDirectory, pathSeparator, "FrameWork", pathSeparator, systemVersion, pathSeparator, "regasm.exe")

        ' This defaults to the 32-bit regasm when the installer context passes no installPlatform.
        Dim platform As String = "x86"
        If Context.Parameters.ContainsKey("installPlatform") Then
            platform = Context.Parameters("installPlatform")
            EventLog.WriteEntry("ObveVik", String.Format("Found installPlatform {0}", platform))
        End If

        Dim runnerExe As String = String.Empty
        ' Any platform value other than x86 or x64 leaves runnerExe empty. File.Exists then fails,
        ' and only a not-found entry is logged.
        Select Case platform
            Case "x86"
                runnerExe = RegAsm32
            Case "x64"
                runnerExe = RegAsm64
        End Select

        If File.Exists(runnerExe) Then
            Dim assemblyFile As String = GetType(RegAsmCodeBaseInstaller).Assembly.Location
            If File.Exists(assemblyFile) Then
                ' The assembly path is quoted so a location containing spaces reaches regasm as a
                ' single argument.
                Dim arguments As String = String.Format("{0} ""{1}""", argument, assemblyFile)
                EventLog.WriteEntry("ObveVik", String.Format("Going to execute command ""{0} {1}""", runnerExe, arguments))

                Dim startInfo As New ProcessStartInfo(runnerExe, arguments)
                Using regProcess As Process = Process.Start(startInfo)

                ' Wait for the registration process to end so we don't continue
                ' before all the keys have been written to the registry.
                Dim seconds As Integer = 10
                ' ExitCode is read only when the process has exited within ten seconds. On
                ' timeout, regasm is left running and only a message is logged.
                If regProcess.WaitForExit(seconds * 1000) Then
                    EventLog.WriteEntry("ObveVik", String.Format("Registering process exited with code {0}", regProcess.ExitCode))
                Else
                    EventLog.WriteEntry("ObveVik", String.Format("Registering process took longer than {0} seconds", seconds))
                End If
                End Using
            Else
                EventLog.WriteEntry("ObveVik", String.Format("Failed to register assembly, file not found: ""{0}""", assemblyFile))
            End If
        Else
            EventLog.WriteEntry("ObveVik", String.Format("Failed to register assembly, file not found: ""{0}""", runnerExe))
        End If
    End Sub

	''' <summary>
	''' When the current user's ActivationKey value is non-empty, it is copied into an
	''' ActivationKeyBackup value under the same key. Any exception raised along the way is caught
	''' and ignored.
	''' </summary>
	Private Sub BackUpValue()
		Try
			Dim rootKey = "HKEY_CURRENT_USER\SOFTWARE\SolbeLia\ObveVik\Security"
			Dim keyLicense = "ActivationKey"
			Dim activationKey As String = CStr(Microsoft.Win32.Registry.GetValue(rootKey, keyLicense, ""))
			If Not String.IsNullOrEmpty(activationKey) Then
				Microsoft.Win32.Registry.SetValue(rootKey, keyLicense & "Backup", activationKey, Microsoft.Win32.RegistryValueKind.String)
			End If
		Catch ex As Exception

		End Try
    End Sub

End Class
