' Presents the profile editor application to its views: it holds the top-level menus, follows the
' application's active mode, and opens the history and diagnostics windows on demand. Changes on
' the application model arrive through WithEvents handlers. When the active mode changes, the
' presenter hooks onto the new mode, announces a new ActiveModePresenter and rebuilds the command
' tab tree from that mode. FindCommand searches whichever tab tree is current. The history
' window's size and position live in registry settings: they are written when the window is
' toggled off or terminates, and read back when it next opens.
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

Public Class ApplicationPresenter
  Inherits PresenterBase
  Implements IApplicationPresenter

#Region "Private: Fields"

  Private _theme As String
  Private _historyPresenter As HistoryPresenter
  Private WithEvents _historyUi As IUserInterface
  Private _recentFiles As RecentFilesPresenter
  Private WithEvents _application As ProfileEditor.Application
  Private WithEvents _activeMode As IApplicationMode
  Private _applicationMenu As IMenuItemPresenter
  Private _quickAccessMenu As IMenuItemPresenter
  Private _helpMenu As IMenuItemPresenter
  Private _commandTabs As IMenuItemPresenter
  Private _diagnosticsWindow As IUserInterface

#End Region

#Region "Constructors"

  ''' <summary>
  ''' The command tab tree built here is only the default; it is replaced whenever the application
  ''' reports a new active mode.
  ''' </summary>
  Sub New(ByVal application As ProfileEditor.Application)
    MyBase.New(application)
    _application = application
    _applicationMenu = New ApplicationMenu(Me)
    _commandTabs = New CommandTabs(Me)
    _helpMenu = New HelpMenu(Me)
  End Sub

#End Region

#Region "Public: Properties"

  ''' <summary>Gets the name of the visual theme.</summary>
  Public ReadOnly Property Theme As String
    Get
      Return _application.GetObveVikTheme
    End Get
  End Property

  ''' <summary>Gets the presenter responsible for the history UserInterface.</summary>
  Public ReadOnly Property HistoryPresenter As HistoryPresenter
    Get
      Return _historyPresenter
    End Get
  End Property

  ''' <summary>Gets the user interface that displays history of the current profile.</summary>
  Public ReadOnly Property HistorryUi As IUserInterface
    Get
      Return _historyUi
    End Get
  End Property

  Public Property RecentFiles As RecentFilesPresenter
    Get
      Return _recentFiles
    End Get
    Set
      ' A notification is raised only when a different instance is assigned, so setting the same
      ' presenter again is silent.
      If Not _recentFiles Is Value Then
        _recentFiles = Value
        OnPropertyChanged(New PropertyChangedEventArgs("RecentFiles"))
      End If
    End Set
  End Property

  ''' <summary>
  ''' Gets the underlying model.
  ''' </summary>
  Public ReadOnly Property Application As IApplication Implements IApplicationPresenter.Application
    Get
      Return _application
    End Get
  End Property

  Public ReadOnly Property ApplicationMenu As IMenuItemPresenter Implements IApplicationPresenter.ApplicationMenu
    Get
      Return _applicationMenu
    End Get
  End Property

  Public ReadOnly Property QuickAccessMenu As IMenuItemPresenter Implements IApplicationPresenter.QuickAccessMenu
    Get
      Return _quickAccessMenu
    End Get
  End Property

  Public ReadOnly Property HelpMenu As IMenuItemPresenter
    Get
      Return _helpMenu
    End Get
  End Property

  Public ReadOnly Property CommandTabs As IMenuItemPresenter Implements IApplicationPresenter.CommandTabs
    Get
      Return _commandTabs
    End Get
  End Property

  ''' <summary>Gets the presenter of the active mode provided by the underlying application.</summary>
  Public ReadOnly Property ActiveModePresenter As IPresenter Implements IApplicationPresenter.ActiveModePresenter
    Get
      ' Yields Nothing while no mode is active. Views learn of a new value from the notifications
      ' raised when the active mode, or that mode's Presenter, changes.
      Return If(_application.ActiveMode Is Nothing, Nothing, _application.ActiveMode.Presenter)
    End Get
  End Property

  ''' <summary>
  ''' Gets or sets the diagnostics window.
  ''' </summary>
  Public Property DiagnosticsWindow As IUserInterface
    Get
      Return _diagnosticsWindow
    End Get
    Set
      _diagnosticsWindow = Value
    End Set
  End Property

#End Region

#Region "Public: Methods"

  ''' <summary>Toggle in and off the history user interface.</summary>
  Public Sub ToggleHistoryUi()
    Dim setting As RegistrySettings = Application.Settings
    ' The window is created lazily on one toggle and torn down on the next, so each opening gets a
    ' fresh window and history presenter.
    If _historyUi Is Nothing Then
      Dim uiFactory As IUserInterfaceFactory = ServiceContainer.GetService(Of IUserInterfaceFactory)()
      _historyUi = uiFactory.CreateUserInterface(UserInterfaceType.FixedSize)
      _historyPresenter = New HistoryPresenter(ServiceContainer)
      Dim historyView As IView = ServiceContainer.GetService(Of IViewFactory)().CreateView(_historyPresenter)
      historyView.Presenter = _historyPresenter
      _historyUi.View = historyView
      ' A stored width and height of zero both mean no geometry was saved, so a 200 by 300 window
      ' opens at its default position. If only one of them is zero, all four stored values are
      ' still restored as they are.
      If setting.HistoryViewHeight = 0 And setting.HistoryViewWidth = 0 Then
        _historyUi.Width = 200.0
        _historyUi.Height = 300.0
      Else
        _historyUi.Width = setting.HistoryViewWidth
        _historyUi.Height = setting.HistoryViewHeight
        _historyUi.Left = setting.HistoryViewLeft
        _historyUi.Top = setting.HistoryViewTop
      End If
      _historyUi.Header = "History"
      _historyUi.Show()
    Else
      ' Geometry is saved before Close so that the next toggle reopens the window where the user
      ' left it.
      setting.HistoryViewWidth = _historyUi.Width
      setting.HistoryViewHeight = _historyUi.Height
      setting.HistoryViewLeft = _historyUi.Left
      setting.HistoryViewTop = _historyUi.Top
      _historyUi.Close()
      _historyUi = Nothing
      If _historyPresenter IsNot Nothing Then
        _historyPresenter.Dispose()
      End If
      _historyPresenter = Nothing
    End If
  End Sub

#End Region

#Region "Private: Event Handlers"

  ''' <summary> 
  ''' Updates the height and width of the history user interface when it is closed 
  ''' so that it opens to that width the next time.
  ''' </summary>
  ''' <param name="sender">Not used.</param>
  ''' <param name="e">Not used.</param>
  Private Sub _historyUi_Terminated(sender As Object, e As EventArgs) Handles _historyUi.Terminated
    Dim registrySettings = DirectCast(Me.Application.Settings, RegistrySettings)
    registrySettings.HistoryViewWidth = _historyUi.Width
    registrySettings.HistoryViewHeight = _historyUi.Height
    registrySettings.HistoryViewLeft = _historyUi.Left
    registrySettings.HistoryViewTop = _historyUi.Top
    ' Clearing both fields after the window ends on its own makes the next ToggleHistoryUi call
    ' build a new window rather than close one that is already gone.
    _historyUi = Nothing
    If _historyPresenter IsNot Nothing Then
      _historyPresenter.Dispose()
      _historyPresenter = Nothing
    End If
  End Sub

  Private Sub _application_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _application.PropertyChanged
    Select Case e.PropertyName
      Case "ActiveMode"
        ' The field is assigned first because WithEvents moves the PropertyChanged handler to the
        ' new mode, and CreateCommandTabs reads this field.
        _activeMode = _application.ActiveMode
        OnPropertyChanged(New PropertyChangedEventArgs("ActiveModePresenter"))
        CreateCommandTabs()
    End Select
  End Sub

  Private Sub _activeMode_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _activeMode.PropertyChanged
    Select Case e.PropertyName
      Case "Presenter"
        OnPropertyChanged(New PropertyChangedEventArgs("ActiveModePresenter"))
    End Select
  End Sub

  Private Sub CreateCommandTabs()
    ' With no active mode, the existing tab tree is kept unchanged.
    If _activeMode Is Nothing Then
      Return
    End If
    ' The mode supplies the tab root. Home is added only when the mode gave no tabs, Help is
    ' always appended, and Debug only when the setting is on. For example, a mode returning two
    ' tabs ends with three, or four with the debug menu.
    _commandTabs = _activeMode.CreateCommandTabs
    If _commandTabs.Children.Count = 0 Then
      _commandTabs.Children.Add(New HomeTab(_commandTabs, Me))
    End If
    _commandTabs.Children.Add(New HelpTab(_commandTabs, Me))
    Dim settings As RegistrySettings = Application.Settings
    If settings.ShowDebugMenu Then
      _commandTabs.Children.Add(New DebugTab(_commandTabs, Me))
    End If
    OnPropertyChanged(New PropertyChangedEventArgs("CommandTabs"))
  End Sub

#End Region

  ''' <summary>
  ''' Depth-first search over the current tab tree, root included, that returns the first item of
  ''' type T or Nothing. Children are pushed in order, so the last child is examined first: with
  ''' tabs Home, Help, Debug, the Debug subtree is searched before Home.
  ''' </summary>
  Public Function FindCommand(Of T As {CommandPresenterBase})() As T
    If _commandTabs Is Nothing Then
      Return Nothing
    End If

    Dim stack As New Stack(Of IMenuItemPresenter)
    stack.Push(_commandTabs)
    While stack.Count > 0
      Dim menuItem = stack.Pop
      If TypeOf menuItem Is T Then
        Return CType(menuItem, T)
      End If

      For Each child As IMenuItemPresenter In menuItem.Children
        stack.Push(child)
      Next
    End While
    Return Nothing
  End Function

  ''' <summary>
  ''' Activates the diagnostics window.
  ''' </summary>
  Public Sub ShowDiagnosticsWindow()
    ' Only one diagnostics window exists at a time, so a call while it is open does nothing. The
    ' Terminated handler clears the field so the next call creates a new window.
    If _diagnosticsWindow IsNot Nothing Then
      Return
    End If

    _diagnosticsWindow = CreateDiagnosticsView()
    AddHandler _diagnosticsWindow.Terminated, Sub()
                                                _diagnosticsWindow = Nothing
                                              End Sub
    _diagnosticsWindow.Show()
  End Sub

  ''' <summary>
  ''' Creates a new window that displays diagnostic information.
  ''' </summary>
  Friend Function CreateDiagnosticsView() As IUserInterface
    ' IApplication is an IServiceContainer, so the factories come from the application.
    Dim userInterfaceFactory = Me.Application.GetService(Of IUserInterfaceFactory)()
    ' The result is cast to a WPF Window, so the factory must return one; any other type throws
    ' InvalidCastException.
    Dim ui = userInterfaceFactory.CreateUserInterface(UserInterfaceType.FixedSize)
    CType(ui, System.Windows.Window).Topmost = False
    CType(ui, System.Windows.Window).Title = "Diagnostics"
    Dim diagnostics = New DiagnosticsViewPresenter(Me.Application)
    Dim viewFactory = Me.Application.GetService(Of IViewFactory)()
    ui.View = viewFactory.CreateView(diagnostics)
    Return ui
  End Function

End Class
