' Command that dismisses the update notice by clearing it on the home presenter, then sets
' HideUpdates on the application.
Imports SolbeLia.Library

Public Class NotNowCommand
    Inherits CommandPresenterBase
    Private _availableUpdatePresenter As AvailableUpdatePresenter

    Friend Sub New(parent As AvailableUpdatePresenter)
        MyBase.New(parent.ServiceContainer, "Modes.HomeMode.UpdateChecker.NotNowCommand")
        _availableUpdatePresenter = parent
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        _availableUpdatePresenter.HomeModePresenter.ClearAvailableUpdate()
        ' The DirectCast throws InvalidCastException unless the mode's application is this
        ' project's Application type.
        DirectCast(_availableUpdatePresenter.HomeModePresenter.Mode.Application, Application).HideUpdates = True
    End Sub
End Class
