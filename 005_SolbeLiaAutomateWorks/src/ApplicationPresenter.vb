Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Library

''' <summary>
''' Presenter of the AutomateWorks application window: its application menu, the ribbon tabs of the
''' application and of the active mode, and the help menu the CAD add-in adds to the host's menus.
''' The ribbon is rebuilt whenever the application activates another mode.
''' </summary>
Public Class ApplicationPresenter
    Inherits PresenterBase
    Implements IAutomateWorksApplicationPresenter

    Private WithEvents _application As Application
    Private ReadOnly _applicationMenu As IMenuItemPresenter
    Private ReadOnly _helpMenu As IMenuItemPresenter
    Private _commandTabs As IMenuItemPresenter

    Public Sub New(application As Application)
        MyBase.New(application)
        _application = application
        _applicationMenu = New ApplicationMenu(Me)
        _helpMenu = New HelpMenu(Me)
        _commandTabs = CreateCommandTabs()
    End Sub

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
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property HelpMenu As IMenuItemPresenter
        Get
            Return _helpMenu
        End Get
    End Property

    ''' <summary>
    ''' The tabs of the active mode, or the application's own tabs when the mode has none.
    ''' </summary>
    Public ReadOnly Property CommandTabs As IMenuItemPresenter Implements IApplicationPresenter.CommandTabs
        Get
            Return _commandTabs
        End Get
    End Property

    Public ReadOnly Property ActiveModePresenter As IPresenter Implements IApplicationPresenter.ActiveModePresenter
        Get
            If _application.ActiveMode Is Nothing Then Return Nothing
            Return _application.ActiveMode.Presenter
        End Get
    End Property

    Public Overridable Function CreateCommandTabs() As IMenuItemPresenter
        Return New CommandTabs(Me)
    End Function

    Private Sub _application_ModeActivated(sender As Object, e As EventArgs) Handles _application.ModeActivated
        Dim modeTabs As IMenuItemPresenter = Nothing
        If _application.ActiveMode IsNot Nothing Then modeTabs = _application.ActiveMode.CreateCommandTabs()
        _commandTabs = If(modeTabs IsNot Nothing AndAlso modeTabs.Children.Count > 0, modeTabs, CreateCommandTabs())
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CommandTabs)))
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ActiveModePresenter)))
    End Sub

End Class
