' View for CreateJobModePresenter whose presenter lives in DataContext; a mouse press on the job
' id text opens that job's page on the server.
Imports System.ComponentModel.Composition
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.AutomateWorks
Imports System.Diagnostics

''' <summary>
''' Interaction logic for CreateJobModeView.xaml
''' </summary>
<Represents(GetType(CreateJobModePresenter))>
Public Class CreateJobModeView
    Implements IView

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    Private Sub JobIdRun_MouseDown(sender As Object, e As Windows.Input.MouseButtonEventArgs)
        Dim jobPresenter = DirectCast(Me.Presenter, CreateJobModePresenter)
        Dim application = DirectCast(jobPresenter.Application, WorkerApplication)
        Dim jobid = jobPresenter.Job.Id

        ' New Uri(base, relative) follows standard URI resolution, so the job path replaces
        ' whatever follows the last slash of the base address.
        Dim url As New Uri(application.ServerInfo.BaseAddress, application.ServerInfo.JobViewPath(jobid))

        ' On .NET Framework, Process.Start with a URL string goes through the shell, which opens
        ' the registered handler for the scheme.
        Process.Start(url.ToString)
    End Sub
End Class
