' Application mode that hosts license activation. The constructor builds an
' ActivationModePresenter. Activate starts ActivateLicenseMode and, when given a single
' RequestActivatingLicenseEventArgs, loads that request's exception, message and activation state
' into the ActivationManagerPresenter. Terminate copies the manager's connection settings into the
' application settings and saves them, then disposes the presenter and ends ActivateLicenseMode.
Imports SolbeLia.ObveVik.UsageProxy.ObveVik6
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security

Namespace SolbeLia.ObveVik
<ModeAttribute()>
Public Class ActivationMode
    Inherits Library.Application.Mode

    Public Sub New(ByVal application As IApplication)
        MyBase.New(application)
        Me.Presenter = New ActivationModePresenter(Me)
    End Sub

    Public Overrides Sub Activate(ByVal ParamArray parameters() As Object)
        MyBase.Activate(parameters)

        ActivateLicenseMode.Activate()

        ' Only a single argument of exactly this kind is acted on; other parameter lists leave the
        ' presenter untouched. The double cast requires the mode presenter's ActivationManager to
        ' be the concrete ActivationManagerPresenter.
        If parameters IsNot Nothing AndAlso
            parameters.Length = 1 AndAlso
            TypeOf (parameters(0)) Is RequestActivatingLicenseEventArgs Then
            Dim e As RequestActivatingLicenseEventArgs = CType(parameters(0), RequestActivatingLicenseEventArgs)

            Dim managerPresenter As ActivationManagerPresenter = CType(CType(Me.Presenter, ActivationModePresenter).ActivationManager, ActivationManagerPresenter)
            managerPresenter.Exception = e.Exception

            ' Exactly one result is translated through the status key; zero or several results
            ' fall back to the event's plain message.
            If e.Results.Count = 1 Then
                managerPresenter.TranslateSecurityResult(e.Results(0))
            Else
                managerPresenter.UpdateMessage(e.Message)
            End If
            managerPresenter.UpdateIsActivated()

            ' The type test is an exact match, so only InvalidVersionException itself triggers the
            ' release followed by a fresh activation, not derived types.
            If e.Exception IsNot Nothing AndAlso e.Exception.[GetType] Is GetType(InvalidVersionException) Then
                managerPresenter.ReleaseLicense.Execute(True)
                managerPresenter.ActivateLicense.Execute(Nothing)
            End If
        End If
    End Sub

    Public Overrides Sub Terminate()
        MyBase.Terminate()

        Dim modePresenter As IActivationModePresenter = CType(Me.Presenter, IActivationModePresenter)
        Dim activationManager As IActivationManagerPresenter = modePresenter.ActivationManager

        ' Values are read through the presenter, so they are copied and saved before
        ' modePresenter.Dispose runs below.
        With Me.Application
            .Settings.LicenseSource = activationManager.Source
            .Settings.LicenseFileDirectoryName = activationManager.LicenseFileDirectoryName
            .Settings.ActivationServerUrl = activationManager.ActivationServerUrl
            .Settings.ActivationCode = activationManager.ActivationCode
            .Settings.LicenseManagerPort = activationManager.LicenseManagerPort
            .Settings.LicenseManagerUrl = activationManager.LicenseManagerUrl
            .Settings.LicenseManagerHostId = activationManager.LicenseManagerHostId
            .Settings.Save()
        End With

        modePresenter.Dispose()

        ActivateLicenseMode.Terminate()
    End Sub
End Class
End Namespace
