' Exposes a BackgroundWorker to COM clients by turning the worker's own events into the DoWork,
' ProgressChanged and RunWorkerCompleted events declared here, which sinks receive through
' IBackgroundWorkerWrapperEvents. One worker is created in the constructor and reused, so only one
' run can be in progress at a time. A DoWork handler runs on a background thread, polls
' CancellationPending, calls ReportProgress and hands back its value through the ByRef Result.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.ComponentModel

<ClassInterface(ClassInterfaceType.None)> _
<ComSourceInterfaces(GetType(IBackgroundWorkerWrapperEvents))> _
Public Class BackgroundWorkerWrapper
    Implements IBackgroundWorkerWrapper


#Region "members"
    Private WithEvents _backgroundWorker As BackgroundWorker

#End Region

#Region "Constructor & Destructor"
    Public Sub New()
        _backgroundWorker = New BackgroundWorker()
        ' Both flags are needed, otherwise BackgroundWorker throws InvalidOperationException from
        ' ReportProgress and CancelAsync.
        _backgroundWorker.WorkerReportsProgress = True
        _backgroundWorker.WorkerSupportsCancellation = True
    End Sub

#End Region

#Region "Propertys"
#End Region

#Region "Methods"
    Public Sub RunWorkerAsync(ByVal Argument As Object) Implements SolbeLia.ResourceManager.IBackgroundWorkerWrapper.RunWorkerAsync
        ' A start request during a run is ignored instead of letting BackgroundWorker throw.
        If Not _backgroundWorker.IsBusy Then
            _backgroundWorker.RunWorkerAsync(Argument)
        End If
    End Sub

    Public ReadOnly Property IsBusy() As Boolean Implements SolbeLia.ResourceManager.IBackgroundWorkerWrapper.IsBusy
        Get
            Return _backgroundWorker.IsBusy
        End Get
    End Property

    Public ReadOnly Property CancellationPending() As Boolean Implements SolbeLia.ResourceManager.IBackgroundWorkerWrapper.CancellationPending
        Get
            Return _backgroundWorker.CancellationPending
        End Get
    End Property

    Public Sub CancelAsync() Implements SolbeLia.ResourceManager.IBackgroundWorkerWrapper.CancelAsync
        If _backgroundWorker.IsBusy Then
            _backgroundWorker.CancelAsync()
        End If

    End Sub

    Public Sub ReportProgress(ByVal percentProgress As Integer) Implements SolbeLia.ResourceManager.IBackgroundWorkerWrapper.ReportProgress
        _backgroundWorker.ReportProgress(percentProgress)
    End Sub

    ''' <summary>
    ''' The handler fills Result by reference, and Cancel is read from CancellationPending only
    ''' after it returns, so cancelling takes effect only if the handler stops early on its own.
    ''' </summary>
    Private Sub _backgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _backgroundWorker.DoWork
        Dim Result As Object = Nothing
        RaiseEvent DoWork(e.Argument, Result)
        e.Result = Result
        e.Cancel = _backgroundWorker.CancellationPending
    End Sub

    Private Sub _backgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles _backgroundWorker.ProgressChanged
        RaiseEvent ProgressChanged(e.ProgressPercentage)
    End Sub

    Private Sub _backgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _backgroundWorker.RunWorkerCompleted
        Dim Result As Object = Nothing
        ' Reading e.Result after a failure or cancellation throws, so Nothing is passed then; this
        ' handler runs through the context captured at start, typically the UI thread.
        If e.Error Is Nothing AndAlso Not e.Cancelled Then
            Result = e.Result
        End If
        RaiseEvent RunWorkerCompleted(Result, e.Cancelled)
    End Sub

    Public Event DoWork(ByVal Argument As Object, ByRef Result As Object)
    Public Event ProgressChanged(ByVal ProgressPercentage As Integer)
    Public Event RunWorkerCompleted(ByVal Result As Object, ByVal Cancelled As Boolean)

#End Region

#Region "IDisposable Support"

#End Region

End Class
