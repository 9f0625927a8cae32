' A menu command, enabled at construction, that opens the diagnostics window through the
' application presenter. Executing it while the window is already open has no effect.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Public Class ShowDiagnosticsWindowCommand
  Inherits SolbeLia.Library.MenuItemPresenterBase

  Private _applicationPresenter As IApplicationPresenter

  Public Sub New(ByVal parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
    MyBase.New(parent, 3)
    Me.CanExecute = True
    _applicationPresenter = applicationPresenter
  End Sub

  Public ReadOnly Property ApplicationPresenter As IApplicationPresenter
    Get
      Return _applicationPresenter
    End Get
  End Property

  Protected Overrides Sub DoExecute(parameter As Object)
    MyBase.DoExecute(parameter)
    ' The cast needs the concrete ApplicationPresenter; any other implementation throws
    ' InvalidCastException here.
    DirectCast(_applicationPresenter, ApplicationPresenter).ShowDiagnosticsWindow()
  End Sub

End Class
