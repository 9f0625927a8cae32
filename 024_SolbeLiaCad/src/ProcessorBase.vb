Imports SolbeLia.Library.Diagnostics
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports SolbeLia.EnterpriseLibrary

Public Class ProcessorBase
    Inherits DependencyObject

#Region "Properties"

    ''' <summary>
    ''' Id of the instance.
    ''' Interesting for statistics.
    ''' </summary>
    Public ReadOnly Property Id As Integer
        Get
            ' The id is assigned on first read, not at construction, so ids follow the order in
            ' which they are first requested.
            If (Not _id.HasValue) Then
                _id = Interlocked.Increment(_nextId) - 1
            End If
            Return _id.Value
        End Get
    End Property

    Dim _id As Integer?

#End Region

#Region "Shared Fields"

    ''' <summary>
    ''' One counter is shared by all processor types and starts at 0.
    ''' </summary>
    Shared _nextId As Integer = 0

#End Region

#Region "Shared Properties"

    ''' <summary>
    ''' The shared state field gets itself, the ProcessorState and the getter/setter methods.
    ''' </summary>
    Public Shared ReadOnly StateProperty As DependencyProperty = DependencyProperty.RegisterAttached("State",
                                                                                                      GetType(ProcessorState),
                                                                                                      GetType(ProcessorBase),
                                                                                                      New FrameworkPropertyMetadata(ProcessorState.Idle))

    Public Shared Function GetState(element As DependencyObject) As ProcessorState
        If element Is Nothing Then Throw New ArgumentNullException("element")
        Return CInt(element.GetValue(StateProperty))
    End Function

    Public Shared Sub SetState(element As DependencyObject, value As ProcessorState)
        If element Is Nothing Then Throw New ArgumentNullException("element")
        element.SetValue(StateProperty, value)
    End Sub

    ''' <summary>
    ''' This field states if a processor is currently running.
    ''' </summary>
    Public Shared ReadOnly IsRunningProperty As DependencyProperty = DependencyProperty.Register("IsRunning",
                                                                                                 GetType(Boolean),
                                                                                                 GetType(ProcessorBase),
                                                                                                 New FrameworkPropertyMetadata(False))

    ''' <summary>
    ''' Property wrapper for the field to easily use the current status.
    ''' </summary>
    Public Property IsRunning As Boolean
        Get
            Return CBool(GetValue(IsRunningProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsRunningProperty, value)
        End Set
    End Property   

    ''' <summary>
    ''' The progress property indicates the current progress of the processor.
    ''' </summary>
    Public Shared ReadOnly ProgressProperty As DependencyProperty = DependencyProperty.Register("Progress",
                                                                                                GetType(Integer),
                                                                                                GetType(ProcessorBase),
                                                                                                New FrameworkPropertyMetadata(0))

    ''' <summary>
    ''' Returns the Progress property from the current processor.
    ''' </summary>
    Public Property Progress As Integer
        Get
            Return CInt(GetValue(ProgressProperty))
        End Get
        Private Set(value As Integer)
            SetValue(ProgressProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Both start at 1, so before AddSteps the progress is 1 of 1, which is 100. Start resets both,
    ''' so each run begins from these counts.
    ''' </summary>
    Private _stepsToGo As Integer = 1
    Private _currentStep As Integer = 1

#End Region

#Region "IsRunning"

    ''' <summary>
    ''' If the ProcessorBase inherited class does override the InternalCanRun() function
    ''' it has to use the Base.CanRun() function.
    ''' </summary>
    Public Function CanRun() As Boolean
        ' A busy worker blocks a new run, whatever InternalCanRun returns.
        If (_backgroundWorker IsNot Nothing) Then
            If (_backgroundWorker.IsBusy = True) Then Return False
        End If
        If InternalCanRun() Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Checks if the ProcessorBase can run.
    ''' </summary>
    Protected Overridable Function InternalCanRun() As Boolean
        Return True
    End Function

    Public Overridable Sub Start()
        ' IsRunning becomes True only once a progress report has been handled, so the worker is
        ' checked instead, as CanRun does.
        If (_backgroundWorker IsNot Nothing) Then Return

        _stepsToGo = 1
        _currentStep = 1

        ' A new worker is needed for each run because RunWorkerCompleted clears the field.
        _backgroundWorker = New System.ComponentModel.BackgroundWorker
        _backgroundWorker.WorkerReportsProgress = True
        _backgroundWorker.WorkerSupportsCancellation = True

        ' The timing ends when RunWorkerCompleted disposes this measure.
        _measure = New TimeMeasure("Running " & Me.GetType.Name)
        _backgroundWorker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' If you call execute you can run Start manually and the processor executes on the main thread.
    ''' It just calls the StartProcess.
    ''' </summary>
    Public Sub Execute()
        ' This runs on the caller's thread with no worker, so RunWorkerCompleted and Terminated
        ' are not raised and CancellationPending has no worker to read.
        Try
            StartProcess()
        Finally
            Me.IsRunning = False
        End Try
    End Sub

#End Region

#Region "BackgroundWorker"

    ''' <summary>
    ''' Running worker for the background thread
    ''' </summary>
    Private WithEvents _backgroundWorker As BackgroundWorker

    ''' <summary>
    ''' Run in a background thread
    ''' </summary>
    Private Sub _backgroundWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles _backgroundWorker.DoWork
        ' A thread's name can be set only once, so threads that already have a name keep it.
        If (String.IsNullOrEmpty(Thread.CurrentThread.Name) = True) Then
            Thread.CurrentThread.Name = String.Format("{0} {1} Thread", Me.GetType.Name, Id)
        End If

        StartProcess()
    End Sub

    ''' <summary>
    ''' Report progress
    ''' </summary>
    Protected Sub ReportProgress(userState As Object)
        ' Without a worker, which is the Execute case, the handler runs directly on the current
        ' thread.
        If (_backgroundWorker Is Nothing) Then
            OnProgressChanged(Me, New ProgressChangedEventArgs(CalculateProgress(), userState))
            Return
        End If
        ' The worker raises ProgressChanged on the context captured by RunWorkerAsync, so the
        ' dependency properties are set on the UI thread when started from it.
        _backgroundWorker.ReportProgress(CalculateProgress(), userState)
    End Sub

    ''' <summary>
    ''' Report progress to UI to update the UI
    ''' </summary>
    Protected Overridable Sub OnProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles _backgroundWorker.ProgressChanged

        ' This is of course responsible to update the UI
        Me.IsRunning = True
        Me.Progress = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' Called when the background worker is completed
    ''' </summary>
    Protected Overridable Sub RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _backgroundWorker.RunWorkerCompleted
        ' The worker is cleared before Terminated is raised, so handlers can call CanRun and Start
        ' again. Terminated carries the completion args, so handlers see Error and Cancelled.
        IsRunning = False
        _backgroundWorker = Nothing

        _measure.Dispose()

        OnTerminated(e)
    End Sub

#End Region

#Region "Progress Step"

    ''' <summary>
    ''' Overall steps to use if you execute point to
    ''' add multiple steps.
    ''' Must be added once the whole process has been started.
    ''' </summary>
    Protected Sub AddSteps(count As Integer)
        ' The count is added to the initial single step. AddSteps(3) gives 4 steps, and at step 1
        ' that reports 25.
        _stepsToGo += count
    End Sub

    ''' <summary>
    ''' Just increments the current step
    ''' to indicate the overall progress.
    ''' </summary>
    Protected Sub IncrementStep(Optional amount As Integer = 1)
        If (_currentStep >= _stepsToGo) Then Return
        ' The add is capped at the total. Adding 2 at 3 of 4 gives 4 of 4, reported as 100.
        _currentStep = Math.Min(_currentStep + amount, _stepsToGo)
    End Sub

    ''' <summary>
    ''' Calculates the Progress and returns it.
    ''' </summary>
    Private Function CalculateProgress() As Integer
        ' A total of zero or less reports 100.
        If (_stepsToGo > 0) Then
            ' CInt rounds to the nearest value. 1 of 3 gives 33 and 2 of 3 gives 67.
            Return CInt((CDbl(_currentStep) / CDbl(_stepsToGo)) * 100.0)
        End If

        Return 100
    End Function

#End Region

#Region "StartProcess"

    ''' <summary>
    ''' Start Processing. Overridable to implement the processors functionality.
    ''' </summary>
    Protected Overridable Sub StartProcess()
    End Sub

#End Region

#Region "Is Running"

    Public Event IsRunningChanged As EventHandler
    Protected Overridable Sub OnIsRunningChanged(e As EventArgs)
        RaiseEvent IsRunningChanged(Me, e)
    End Sub

#End Region

    Public Overridable Function Abort() As Boolean
        ' Cancellation takes effect only if StartProcess polls CancellationPending and stops.
        If (_backgroundWorker Is Nothing) Then Return False

        _backgroundWorker.CancelAsync()
        Return True
    End Function

    ''' <summary>
    ''' Returns whether cancellation of the background worker has been requested.
    ''' </summary>
    Public ReadOnly Property CancellationPending As Boolean
        Get
            ' This is valid only while a worker exists, which means between Start and
            ' RunWorkerCompleted.
            Return _backgroundWorker.CancellationPending
        End Get
    End Property

    Dim _measure As TimeMeasure

    Protected Overridable Sub InitializeDefaultSettings()
        Logging.LogVerbose(String.Format("Initializing default settings of {0}", Me.GetType.Name), Me.GetType.Name)
    End Sub

    Protected Overridable Function Initialize() As Boolean
        Logging.LogVerbose(String.Format("Initializing {0}", Me.GetType.Name), Me.GetType.Name)
        Return True
    End Function

    Protected Overridable Sub Terminate()
        Logging.LogVerbose(String.Format("Terminating {0}", Me.GetType.Name), Me.GetType.Name)
    End Sub

    Public Event Terminated As EventHandler
    Protected Overridable Sub OnTerminated(e As EventArgs)
        RaiseEvent Terminated(Me, e)
    End Sub
End Class
