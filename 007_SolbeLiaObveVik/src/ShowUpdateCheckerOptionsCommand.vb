' Starts the updater program in configuration mode. DoExecute looks for updater.exe in the folder
' holding this assembly and passes /configure, followed by the host window handle when one is
' available.
Imports System.IO
Imports System.Text
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports System.Security.Principal
Namespace SolbeLia.ObveVik
Public Class ShowUpdateCheckerOptionsCommand
	Inherits CommandPresenterBase

	Private _host As IApplicationHost

	Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, host As IApplicationHost)
		MyBase.New(serviceContainer, "Modes.OptionsMode.ShowUpdateCheckerOptionsCommand")
		_host = host
		Me.CanExecute = True
	End Sub

	Protected Overrides Sub DoExecute(parameter As Object)
		MyBase.DoExecute(parameter)

		Dim updatePath As String = Path.GetDirectoryName(Me.[GetType]().Assembly.Location) + "\updater.exe"
		' Stays 0 when there is no host or the host throws NotImplementedException for HWnd, and
		' then no handle argument is added. For example, handle 1234 gives the arguments
		' "/configure 1234".
		Dim hWnd As Integer
		If _host IsNot Nothing Then
			Try
				hWnd = _host.HWnd
			Catch e As NotImplementedException
			End Try
		End If

		Dim args As New StringBuilder()
		args.Append("/configure")
		If hWnd <> 0 Then
			args.Append(" ")
			args.Append(hWnd)
		End If

		Process.Start(New ProcessStartInfo(updatePath, args.ToString()))
	End Sub


End Class
End Namespace
