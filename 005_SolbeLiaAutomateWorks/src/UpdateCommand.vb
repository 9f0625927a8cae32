' Command that passes the update URL to Process.Start, so the operating system opens it with its
' default handler, for example a browser for an http address.
Imports System.Diagnostics
Imports SolbeLia.Library

Public Class UpdateCommand
    Inherits CommandPresenterBase
    Private _availableUpdatePresenter As AvailableUpdatePresenter

    Friend Sub New(parent As AvailableUpdatePresenter)
        MyBase.New(parent.ServiceContainer, "Modes.HomeMode.UpdateChecker.UpdateCommand")
        _availableUpdatePresenter = parent
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        Process.Start(_availableUpdatePresenter.UpdateUrl)
    End Sub
End Class
