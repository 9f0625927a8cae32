Imports System.ComponentModel
Imports System.Security
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

''' <summary>
''' The mode the worker starts in.
''' </summary>
<Mode>
Public Class WorkerHomeMode
    Inherits HomeMode

    Public Sub New(application As WorkerApplication)
        MyBase.New(application)
        Presenter = New WorkerHomeModePresenter(Me)
    End Sub

    Public Overrides Function GetService(Of T As Class)() As T
        Return Application.GetService(Of T)()
    End Function

End Class

Public Class WorkerHomeModePresenter
    Inherits HomeModePresenter

    Friend Sub New(mode As WorkerHomeMode)
        MyBase.New(mode)
    End Sub

End Class

''' <summary>
''' Asks for the credentials of the AutomateWorks server. A login the server refuses leaves the
''' worker here with the reason in the messages; a good one returns home.
''' </summary>
<Mode>
Public Class LoginMode
    Inherits Mode

    Public Sub New(application As WorkerApplication)
        MyBase.New(application)
        Presenter = New LoginModePresenter(Me)
    End Sub

    Public Overrides Function GetService(Of T As Class)() As T
        Return Application.GetService(Of T)()
    End Function

    Public Function Login(userName As String, password As SecureString) As Boolean
        Dim application = DirectCast(Me.Application, WorkerApplication)
        Dim presenter = DirectCast(Me.Presenter, LoginModePresenter)
        Dim serverInfo = application.ServerInfo
        serverInfo.Username = Encryption.ToSecureString(userName)
        serverInfo.Password = password
        Try
            Using api As New AWSRestAPI(serverInfo)
                api.LogIn()
            End Using
        Catch ex As LoginFailedException
            serverInfo.Username = Nothing
            serverInfo.Password = Nothing
            presenter.Messages.ReportMessage(Severity.Error, ex.Message, GetType(LoginMode).Name, Nothing)
            Return False
        End Try
        Dim settings = DirectCast(application.Settings, WorkerSettings)
        If settings.RememberCredentials Then
            settings.UserName = userName
            settings.Password = password
            settings.Save()
        End If
        application.ActivateHomeMode()
        Return True
    End Function

End Class

Public Class LoginModePresenter
    Inherits WorkerModePresenterBase

    Private ReadOnly _messages As MessageService
    Private _userName As String
    Private _password As SecureString

    Friend Sub New(mode As LoginMode)
        MyBase.New(mode)
        _messages = New MessageService(mode)
        Dim settings = TryCast(mode.Application.Settings, WorkerSettings)
        If settings IsNot Nothing Then _userName = settings.UserName
    End Sub

    Public Shadows ReadOnly Property Mode As LoginMode
        Get
            Return DirectCast(MyBase.Mode, LoginMode)
        End Get
    End Property

    Public ReadOnly Property Messages As MessageService
        Get
            Return _messages
        End Get
    End Property

    Public Property UserName As String
        Get
            Return _userName
        End Get
        Set(value As String)
            _userName = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(UserName)))
        End Set
    End Property

    Public Property Password As SecureString
        Get
            Return _password
        End Get
        Set(value As SecureString)
            _password = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Password)))
        End Set
    End Property

End Class

''' <summary>
''' Lists the jobs of the AutomateWorks server.
''' </summary>
<Mode>
Public Class WorkerMode
    Inherits Mode

    Public Sub New(application As WorkerApplication)
        MyBase.New(application)
        Presenter = New WorkerModePresenter(Me)
    End Sub

    Public Overrides Function GetService(Of T As Class)() As T
        Return Application.GetService(Of T)()
    End Function

    Public Overrides Sub Activate()
        MyBase.Activate()
        DirectCast(Presenter, WorkerModePresenter).Refresh()
    End Sub

End Class

Public Class WorkerModePresenter
    Inherits WorkerModePresenterBase

    Private ReadOnly _messages As MessageService
    Private _jobs As Job() = New Job() {}

    Friend Sub New(mode As WorkerMode)
        MyBase.New(mode)
        _messages = New MessageService(mode)
    End Sub

    Public ReadOnly Property Messages As MessageService
        Get
            Return _messages
        End Get
    End Property

    Public ReadOnly Property Jobs As Job()
        Get
            Return _jobs
        End Get
    End Property

    Public Sub Refresh()
        Try
            Using api As New AWSRestAPI(WorkerApplication.ServerInfo)
                _jobs = api.GetJobs()
            End Using
        Catch ex As Exception
            _messages.ReportMessage(ex)
        End Try
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Jobs)))
    End Sub

End Class

''' <summary>
''' Creates a job from the configurator workbook: its named ranges are the input fields, sent with
''' their current values.
''' </summary>
<Mode>
Public Class CreateJobMode
    Inherits Mode

    Private ReadOnly _jobRequest As New JobRequest()

    Public Sub New(application As WorkerApplication)
        MyBase.New(application)
        Presenter = New CreateJobModePresenter(Me)
    End Sub

    Public Overrides Function GetService(Of T As Class)() As T
        Return Application.GetService(Of T)()
    End Function

    Public ReadOnly Property JobRequest As JobRequest
        Get
            Return _jobRequest
        End Get
    End Property

    Public Overrides Sub Activate()
        MyBase.Activate()
        Dim application = DirectCast(Me.Application, WorkerApplication)
        Dim workbook = application.GetConfiguratorWorkbook()
        If workbook Is Nothing Then Return
        _jobRequest.Configurator = New ConfiguratorInfo() With {.Name = IO.Path.GetFileNameWithoutExtension(workbook.FileName)}
        _jobRequest.Inputs.Clear()
        For Each namedRange In workbook.NamedRanges()
            Dim cell = TryCast(namedRange.RefersTo, ISingleCellRange)
            If cell IsNot Nothing Then _jobRequest.Inputs(namedRange.Name) = cell.Value
        Next
        DirectCast(Presenter, CreateJobModePresenter).SubmitJobCommand.CanExecute = True
    End Sub

    ''' <summary>
    ''' Sends the job to the server; the server's job is shown by the presenter.
    ''' </summary>
    Public Sub SubmitJob()
        Dim presenter = DirectCast(Me.Presenter, CreateJobModePresenter)
        Try
            Using api As New AWSRestAPI(DirectCast(Application, WorkerApplication).ServerInfo)
                presenter.Job = api.SubmitJob(_jobRequest)
            End Using
        Catch ex As Exception
            presenter.Messages.ReportMessage(ex)
        End Try
    End Sub

End Class
