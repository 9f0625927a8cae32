' Builds the default command tab tree: Home and Help tabs, plus a Debug tab when the ShowDebugMenu
' setting is on.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

Public Class CommandTabs
  Inherits MenuItemPresenterBase

#Region "Private Fields"
  Private _applicationPresenter As ApplicationPresenter
#End Region

  Public Sub New(applicationPresenter As ApplicationPresenter)
    MyBase.New(applicationPresenter.ServiceContainer, "MainUserInterface.CommandTabs")
    _applicationPresenter = applicationPresenter
    Children.Add(New HomeTab(Me, _applicationPresenter))
    Children.Add(New HelpTab(Me, _applicationPresenter))
    ' The setting is read once here, so changing it takes effect only when a tab tree is built
    ' again.
    Dim settings As RegistrySettings = applicationPresenter.Application.Settings
    If settings.ShowDebugMenu Then
      Children.Add(New DebugTab(Me, _applicationPresenter))
    End If
  End Sub

#Region "Public: Properties"

  Public ReadOnly Property ApplicationPresenter As ApplicationPresenter
    Get
      Return _applicationPresenter
    End Get
  End Property

#End Region

End Class
