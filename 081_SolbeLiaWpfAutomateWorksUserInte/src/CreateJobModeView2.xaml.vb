' Code-behind for the job-creation view. It keeps its presenter in DataContext, and when the job
' id is clicked it opens the created job's page through the shell.
#Region " Imports "

Imports System.Windows
Imports System.Windows.Input
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

#End Region 'Imports

<Interfaces.Application.Represents(GetType(CreateJobModePresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Partial Public Class CreateJobModeView2
    Implements Interfaces.Application.IView

#Region " Constructor "

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region " Presenter "

    Public Property Presenter() As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            ' DirectCast throws InvalidCastException if DataContext holds a non-null object that
            ' is not an IPresenter.
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property


    ''' <summary>
    ''' Expects a CreateJobModePresenter whose mode belongs to a WorkerApplication, and either cast
    ''' throws otherwise.
    ''' </summary>
    Private Sub JobIdRun_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim jobPresenter = DirectCast(Me.Presenter, CreateJobModePresenter)
        Dim app As WorkerApplication = DirectCast(jobPresenter.Mode.Application, WorkerApplication)
        Dim jobId As System.Guid = jobPresenter.Job.Id

        ' Joins this job's view path onto the server base address and hands the absolute URI
        ' string to Process.Start, which opens it with the default handler.
        System.Diagnostics.Process.Start(New System.Uri(app.ServerInfo.BaseAddress, app.ServerInfo.JobViewPath(jobId)).ToString)
    End Sub

#End Region 'Presenter

End Class
