' Base presenter for a table view owned by a document manager mode presenter, holding its tabs,
' the active tab and commands to attach or detach the view. Setting ActiveTab drives the tabs'
' lifecycle callbacks, then the subclass hook, then change notification. Disposal releases both
' commands after the base presenter.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
Public MustInherit Class TableViewPresenter
  Inherits PresenterBase
  Implements Interfaces.ObveVik.ITableViewPresenter

  Friend Sub New(parent As DocumentManagerModePresenter)
    MyBase.New(parent.ServiceContainer)
    _documentManagerModePresenter = parent
    ' Both commands are created here from the parent, so this class disposes them.
    _attachView = New AttachTableViewCommand(parent, True)
    _detachView = New DetachTableViewCommand(parent, True)
  End Sub

  Private _tabs As New ObservableCollection(Of TableViewTabPresenter)
  Public ReadOnly Property Tabs As ObservableCollection(Of TableViewTabPresenter)
    Get
      Return _tabs
    End Get
  End Property

  ''' <summary>
  ''' Shadows hides the base IsEnabled instead of overriding it, so callers typed as the base class
  ''' bypass this property.
  ''' </summary>
  Public Shadows Property IsEnabled As Boolean
    Get
      Return MyBase.IsEnabled
    End Get
    Set
      MyBase.IsEnabled = Value

    End Set
  End Property

  Private _activeTab As TableViewTabPresenter = Nothing
  Public Property ActiveTab As TableViewTabPresenter
    Get
      Return _activeTab
    End Get
    Set(value As TableViewTabPresenter)
      ' The old tab is deactivated before the field changes and the new one activated after;
      ' reassigning the same tab deactivates and reactivates it, and Nothing just clears it.
      If _activeTab IsNot Nothing Then
        _activeTab.OnDeactivated()
      End If
      _activeTab = value

      If _activeTab IsNot Nothing Then
        _activeTab.OnActivated()
      End If
      OnTabActivated(_activeTab)
      OnPropertyChanged(New PropertyChangedEventArgs("ActiveTab"))
    End Set
  End Property

  Private _documentManagerModePresenter As DocumentManagerModePresenter
  Public ReadOnly Property DocumentManagerModePresenter As DocumentManagerModePresenter
    Get
      Return _documentManagerModePresenter
    End Get
  End Property

  Private _attachView As ICommandPresenter
  Public ReadOnly Property AttachViewCommand As ICommandPresenter Implements Interfaces.ObveVik.ITableViewPresenter.AttachViewCommand
    Get
      Return _attachView
    End Get
  End Property

  Private _detachView As ICommandPresenter
  Public ReadOnly Property DetachViewCommand As ICommandPresenter Implements Interfaces.ObveVik.ITableViewPresenter.DetachViewCommand
    Get
      Return _detachView
    End Get
  End Property


  Protected Overrides Sub Dispose(disposing As Boolean)
    MyBase.Dispose(disposing)
    _attachView.Dispose()
    _detachView.Dispose()
  End Sub

  Public Sub GotFocus()
  End Sub

  ''' <summary>
  ''' Runs on every ActiveTab assignment, with Nothing when the tab is cleared.
  ''' </summary>
  Protected Overridable Sub OnTabActivated(tab As TableViewTabPresenter)

  End Sub

  Public Overridable Sub OnActivated()
  End Sub

End Class
End Namespace
