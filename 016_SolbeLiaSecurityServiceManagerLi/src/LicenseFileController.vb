Imports SolbeLia.Interfaces.Security

''' <summary>
''' The license manager's controller of the license directory: the license files presenter with
''' the activation period and activation server given once, reporting its files as
''' LicenseFileWrapper.
''' </summary>
Public Class LicenseFileController
	Inherits LicenseFilesPresenter

	Private ReadOnly _activateForDays As Integer

	Public Shadows Event KeyAdded(sender As LicenseFileController, key As LicenseFileWrapper)
	Public Shadows Event KeyRemoved(sender As LicenseFileController, key As LicenseFileWrapper)

	Public Sub New(activateForDays As Integer, activationServerUrl As String)
		MyBase.New(activationServerUrl)
		_activateForDays = activateForDays
	End Sub

	Private Sub OnKeyAdded(sender As LicenseFilesPresenter, key As LicenseFilePresenter) Handles MyBase.KeyAdded
		RaiseEvent KeyAdded(Me, key)
	End Sub

	Private Sub OnKeyRemoved(sender As LicenseFilesPresenter, key As LicenseFilePresenter) Handles MyBase.KeyRemoved
		RaiseEvent KeyRemoved(Me, key)
	End Sub

	''' <summary>
	''' A context with the ports of the settings; callers may change them before activating.
	''' </summary>
	Public Overloads Function CreateActivationContext(activationKey As String, useTempFileName As Boolean) As ActivationContext
		Return CreateActivationContext(activationKey, useTempFileName, _activateForDays, SettingsHelper.ServerPort, SettingsHelper.ISVPort)
	End Function

	''' <summary>
	''' Reads the license directory.
	''' </summary>
	Public Overloads Sub Init(context As ActivationContext)
		Init()
	End Sub

	Public Overloads Sub Activate(context As ActivationContext)
		Activate({context}, True)
	End Sub

	''' <summary>
	''' Activates every license file again for the new ports.
	''' </summary>
	Public Sub ChangeServerPort(serverPort As Integer, isvPort As Integer)
		RefreshAll(_activateForDays, serverPort, isvPort, True)
	End Sub
End Class
