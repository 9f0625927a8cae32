' Exposes the user logged in to the automation server and handles logging out. The constructor
' takes the WorkerApplication from its mode, builds an AWSRestAPI from that application's
' ServerInfo and fetches the current user once. CurrentUser change notifications go through the
' Dispatcher, and the log-out command clears stored and in-memory credentials before switching to
' login mode.
Imports System.ComponentModel
Imports SolbeLia.Library
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Presenters

Public Class LoggedInUserPresenter
    Inherits SolbeLia.Library.Application.TypedModePresenter(Of SolbeLia.Library.Application.Mode)

    Private _api As AWSRestAPI
    Private _currentUser As User

    Friend ReadOnly Property Api As AWSRestAPI
        Get
            Return Me._api
        End Get
    End Property

    Public Property CurrentUser As User
        Get
            Return Me._currentUser
        End Get
        Set(value As User)
            ' Both the field write and the notification run through the Dispatcher, so listeners
            ' see the new value when the event fires.
            Me.Dispatcher.Invoke(New Action(Sub()
                                                Me._currentUser = value
                                                Me.OnPropertyChanged("CurrentUser")
                                            End Sub))
        End Set
    End Property
    Private WithEvents _logOutCommand As SimpleCommand

    Public ReadOnly Property LogOutCommand As SimpleCommand
        Get
            Return Me._logOutCommand
        End Get
    End Property


    Friend Sub New(ByVal mode As SolbeLia.Library.Application.Mode)
        MyBase.New(mode)
        Me._logOutCommand = New SimpleCommand(Me.ServiceContainer, Nothing) With {.CanExecute = True}
        ' Must come before the next line, which reads ServerInfo through the WorkerApplication
        ' property.
        Me._workerApplication = DirectCast(Me.Mode.Application, WorkerApplication)
        Me._api = New AWSRestAPI(Me.WorkerApplication.ServerInfo)


        ' A failed login leaves CurrentUser as Nothing and the presenter is still constructed; any
        ' other exception from FetchLoggedInUser escapes the constructor.
        Try
            Me.FetchLoggedInUser()

        Catch ex As SolbeLia.Interfaces.Security.LoginFailedException
            Me.CurrentUser = Nothing

        End Try

    End Sub
    Private _workerApplication As WorkerApplication
    Public ReadOnly Property WorkerApplication As WorkerApplication
        Get
            Return Me._workerApplication
        End Get
    End Property

    Public Sub FetchLoggedInUser()
        Try
            ' The field is set on the calling thread, and only the notification is marshalled
            ' through the Dispatcher.
            Me._currentUser = Me._api.GetUser()
            Me.Dispatcher.Invoke(New Action(Sub()
                                                Me.OnPropertyChanged("CurrentUser")
                                            End Sub))
        Catch ex As Exception
            ' Any failure clears the user, raises the change notification and passes the error on.
            Me.CurrentUser = Nothing
            Throw
        End Try
    End Sub
    Public Sub Logout()
        Dim settings As WorkerSettings = DirectCast(Me.Mode.Application.Settings, WorkerSettings)
        settings.UserName = String.Empty
        ' The Password setter stores Nothing or a zero-length value as an empty string rather than
        ' encrypting it.
        settings.Password = Encryption.ToSecureString(String.Empty)

        Dim serverInfo As AWServerInfo = DirectCast(Me.Mode.Application, WorkerApplication).ServerInfo
        serverInfo.Username = Nothing
        serverInfo.Password = Nothing
        ' Credentials are cleared in both the persisted settings and the live ServerInfo before
        ' login mode is activated.
        DirectCast(Me.Mode.Application, Application).ActivateLoginMode()
    End Sub

#Region "Command Handlers"
    Private Sub _logOutCommand_Executed(ByVal sender As Object, ByVal e As EventArgs) Handles _logOutCommand.Executed
        Me.Logout()
    End Sub
#End Region

#Region "Dispose"
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        MyBase.Dispose(disposing)
        ' The null check and reset make a second Dispose call skip the API client.
        If Me._api IsNot Nothing Then
            Me._api.Dispose()
            Me._api = Nothing
        End If
    End Sub

#End Region


End Class
