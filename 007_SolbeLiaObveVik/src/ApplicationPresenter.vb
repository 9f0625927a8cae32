Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Presenter of the ObveVik application: the active mode's presenter, the notifications list and
    ''' the progress shown while long tasks run.
    ''' </summary>
    Partial Public Class ApplicationPresenter
        Inherits PresenterBase
        Implements IApplicationPresenter

        Private WithEvents _application As Application
        Private ReadOnly _notifications As NotificationsPresenter
        Private ReadOnly _progressPresenter As ProgressPresenter

        Public Sub New(application As Application)
            MyBase.New(application)
            _application = application
            _notifications = New NotificationsPresenter(Me)
            _progressPresenter = New ProgressPresenter(application)
        End Sub

        Public ReadOnly Property Application As IApplication Implements IApplicationPresenter.Application
            Get
                Return _application
            End Get
        End Property

        Private _applicationMenu As SolidWorksAddinMenu
        Private _applicationMenuProfile As Profile

        ''' <summary>
        ''' The add-in's menu, built for the active profile; a new one after the profile changes.
        ''' </summary>
        Public ReadOnly Property ApplicationMenu As IMenuItemPresenter Implements IApplicationPresenter.ApplicationMenu
            Get
                If _applicationMenu Is Nothing OrElse _applicationMenuProfile IsNot _application.Profile Then
                    _applicationMenu?.Dispose()
                    _applicationMenuProfile = _application.Profile
                    _applicationMenu = New SolidWorksAddinMenu(Me)
                End If
                Return _applicationMenu
            End Get
        End Property

        Public ReadOnly Property QuickAccessMenu As IMenuItemPresenter Implements IApplicationPresenter.QuickAccessMenu
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property CommandTabs As IMenuItemPresenter Implements IApplicationPresenter.CommandTabs
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property ActiveModePresenter As IPresenter Implements IApplicationPresenter.ActiveModePresenter
            Get
                If _application.ActiveMode Is Nothing Then Return Nothing
                Return _application.ActiveMode.Presenter
            End Get
        End Property

        Public ReadOnly Property Notifications As NotificationsPresenter
            Get
                Return _notifications
            End Get
        End Property

        Public ReadOnly Property ProgressPresenter As ProgressPresenter
            Get
                Return _progressPresenter
            End Get
        End Property

        ''' <summary>
        ''' Lets the dispatcher process pending work while a long task runs on the UI thread.
        ''' </summary>
        Public Shadows Sub DoEvents()
            MyBase.DoEvents()
        End Sub

        Private Sub _application_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _application.PropertyChanged
            If e.PropertyName = "ActiveMode" Then
                OnPropertyChanged(New PropertyChangedEventArgs("ActiveModePresenter"))
            End If
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            _notifications.Dispose()
            _progressPresenter.Dispose()
            _applicationMenu?.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

    ''' <summary>
    ''' Progress of a running task: a start/end count, so nested tasks keep the progress shown until
    ''' the outermost one ends, and the message of the step in progress.
    ''' </summary>
    Public Interface IProgressPresenter
        Sub StartProgress()
        Sub EndProgress()
        Property Message As String
        ReadOnly Property IsInProgress As Boolean
    End Interface

    Public Class ProgressPresenter
        Inherits PresenterBase
        Implements IProgressPresenter

        Private _count As Integer
        Private _message As String

        Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
            MyBase.New(serviceContainer)
        End Sub

        Public Sub StartProgress() Implements IProgressPresenter.StartProgress
            _count += 1
            If _count = 1 Then OnPropertyChanged(New PropertyChangedEventArgs("IsInProgress"))
        End Sub

        Public Sub EndProgress() Implements IProgressPresenter.EndProgress
            If _count = 0 Then Return
            _count -= 1
            If _count = 0 Then
                Message = Nothing
                OnPropertyChanged(New PropertyChangedEventArgs("IsInProgress"))
            End If
        End Sub

        Public ReadOnly Property IsInProgress As Boolean Implements IProgressPresenter.IsInProgress
            Get
                Return _count > 0
            End Get
        End Property

        Public Property Message As String Implements IProgressPresenter.Message
            Get
                Return _message
            End Get
            Set(value As String)
                _message = value
                OnPropertyChanged(New PropertyChangedEventArgs("Message"))
            End Set
        End Property

    End Class

End Namespace
