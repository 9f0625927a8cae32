' Presenter that gives a view the inputs of a CreateJobMode's job request, a message service built
' from the mode's application, and a command that submits the job. Executing the command calls
' UsageProxy.AutomateWorksWorker.SubmitJob.Submit first and then the mode's SubmitJob.
Imports SolbeLia.Library

Public Class CreateJobModePresenter
    Inherits WorkerModePresenterBase

    Friend Sub New(mode As CreateJobMode)
        MyBase.New(mode)
        _messages = New MessageService(mode.Application)
        _mode = mode
    End Sub

    Private _mode As CreateJobMode
    Private _messages As MessageService

    Public ReadOnly Property InputFieldValues As IEnumerable(Of KeyValuePair(Of String, Object))
        Get
            ' Reads through _mode on every get, so it reflects whichever JobRequest the mode holds
            ' at that moment.
            Return _mode.JobRequest.Inputs
        End Get
    End Property
    Public ReadOnly Property Messages As MessageService
        Get
            Return _messages
        End Get
    End Property

    ''' <summary>
    ''' CanExecute is set to False here, so the command starts disabled.
    ''' </summary>
    Private WithEvents _submitJobCommand As New SimpleCommand(ServiceContainer, Nothing) With {.CanExecute = False}
    Public ReadOnly Property SubmitJobCommand As SimpleCommand
        Get
            Return _submitJobCommand
        End Get
    End Property

    Public Property Job As Job
        Get
            Return _job
        End Get
        Set
            _job = Value
            ' The event name must match the property name exactly, or bound views won't refresh.
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Job"))
        End Set
    End Property
    Private _job As Job

    Private Sub _submitJobCommand_Executed(sender As Object, e As EventArgs) Handles _submitJobCommand.Executed
        UsageProxy.AutomateWorksWorker.SubmitJob.Submit()

        _mode.SubmitJob()
    End Sub

End Class
