' Command that saves the offered version as the skip version in the registry-backed settings, then
' clears the update notice from the home presenter.
Imports SolbeLia.Library

Public Class SkipCommand
    Inherits CommandPresenterBase
    Private _availableUpdatePresenter As AvailableUpdatePresenter

    Friend Sub New(parent As AvailableUpdatePresenter)
        MyBase.New(parent.ServiceContainer, "Modes.HomeMode.UpdateChecker.SkipCommand")
        _availableUpdatePresenter = parent
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        ' The DirectCast throws InvalidCastException when the application's settings are not a
        ' RegistrySettings instance.
        DirectCast(_availableUpdatePresenter.HomeModePresenter.Mode.Application.Settings, RegistrySettings).UpdateCheckerSkipVersion = _availableUpdatePresenter.Version
        _availableUpdatePresenter.HomeModePresenter.ClearAvailableUpdate()
    End Sub
End Class
