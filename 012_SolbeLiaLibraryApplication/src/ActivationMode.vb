' Application mode that hosts license activation. Constructing it builds an
' ActivationModePresenter over itself. Activate feeds the outcome of a license request into that
' presenter's activation manager. Terminate copies the manager's license and connection settings
' back into the application settings before tearing the presenter down. Both methods reach the
' manager through the presenter's ActivationManager property, cast to ActivationManagerPresenter.
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application.ActivationManagerPresenter

Namespace SolbeLia.Library.Application

<ModeAttribute>
Public Class ActivationMode
	Inherits Mode

	Public Sub New(application As IApplication)
		MyBase.New(application)
		' The presenter is built only after the base constructor has run, since it is handed this
		' mode.
		Me.Presenter = New ActivationModePresenter(Me)
	End Sub

    Public Overrides Sub Activate(parameters() As Object)
        MyBase.Activate(parameters)
        ' Any other parameter shape leaves the manager untouched, including Nothing, no arguments
        ' or more than one argument.
        If parameters IsNot Nothing AndAlso parameters.Length = 1 AndAlso TypeOf parameters(0) Is RequestActivatingLicenseEventArgs Then
            Dim requestArgs As RequestActivatingLicenseEventArgs = CType(parameters(0), RequestActivatingLicenseEventArgs)
            Dim this As ActivationManagerPresenter = CType(DirectCast(Me.Presenter, ActivationModePresenter).ActivationManager, ActivationManagerPresenter)
            this.Exception = requestArgs.Exception
            ' A single result is translated directly; zero or several results fall back to the
            ' request's plain message.
            If requestArgs.Results.Count = 1 Then
                this.TranslateSecurityResult(requestArgs.Results(0))
            Else
                this.UpdateMessage(requestArgs.Message)
            End If
            this.UpdateIsActivated()
            ' The type test is exact, so subclasses of InvalidVersionException do not trigger the
            ' release-then-activate sequence below.
            If requestArgs.Exception IsNot Nothing AndAlso requestArgs.Exception.GetType Is GetType(InvalidVersionException) Then
                CType(this.ReleaseLicense, System.Windows.Input.ICommand).Execute(True)
                CType(this.ActivateLicense, System.Windows.Input.ICommand).Execute(Nothing)
            End If
        End If
    End Sub

    Public Overrides Sub Terminate()
        Dim modePresenter As ActivationModePresenter = CType(Me.Presenter, ActivationModePresenter)
        Dim manager As ActivationManagerPresenter = CType(modePresenter.ActivationManager, ActivationManagerPresenter)
        Dim currentApplication As IApplication = Me.Application
        ' Values are read before the presenter is disposed below. Source and activation code are
        ' stored per licensed application name.
        currentApplication.Settings.LicenseSourceFor(manager.LicensedApplicationName) = manager.Source
        currentApplication.Settings.ActivationCodeFor(manager.LicensedApplicationName) = manager.ActivationCode
        currentApplication.Settings.LicenseFileDirectoryName = manager.LicenseFileDirectoryName
        currentApplication.Settings.ActivationServerUri = manager.ActivationServerUri
        currentApplication.Settings.LicenseManagerPort = manager.LicenseManagerPort
        currentApplication.Settings.LicenseManagerHostName = manager.LicenseManagerHostName
        currentApplication.Settings.LicenseManagerHostId = manager.LicenseManagerHostId
        currentApplication.Settings.Save()
        modePresenter.Dispose()
        MyBase.Terminate()
    End Sub

End Class
End Namespace
