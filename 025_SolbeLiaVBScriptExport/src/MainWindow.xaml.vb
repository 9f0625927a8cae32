' Exports the script whose path is given as the first command-line argument, running the work in
' the background and reporting progress in the window. The constructor reads the path, and
' Window_Loaded starts a BackgroundWorker with it. DoWork drives a cExport, whose ReportStatus
' events are forwarded through ReportProgress so that Status is set on the UI thread. On
' completion the window closes if the result is "Finished" and otherwise shows the result as
' Status. While the worker runs, closing the window asks the user to confirm.
Imports System.Windows
Imports CW2007Export
Imports CW2007Export.Common

Partial Class MainWindow

    ''' <summary>
    ''' Backs ScriptPath; the empty default makes Window_Loaded report that no script was given.
    ''' </summary>
    Public Shared ReadOnly ScriptPathProperty As DependencyProperty = DependencyProperty.Register( _
        "ScriptPath", _
        GetType(String), _
        GetType(MainWindow), _
        New FrameworkPropertyMetadata(String.Empty))

    Public Shared ReadOnly StatusProperty As DependencyProperty = DependencyProperty.Register( _
        "Status", _
        GetType(String), _
        GetType(MainWindow), _
        New FrameworkPropertyMetadata(String.Empty))

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim args As String() = System.Environment.GetCommandLineArgs()
        ' GetCommandLineArgs puts the program path at index 0, so index 1 is the first real
        ' argument; any further arguments are ignored.
        If args.Count > 1 Then
            ScriptPath = args(1)
        End If
    End Sub

    Public Property ScriptPath As String
        Get
            Return CType(Me.GetValue(ScriptPathProperty), String)
        End Get
        Set(value As String)
            SetValue(ScriptPathProperty, value)
        End Set
    End Property

    Public Property Status As String
        Get
            Return CType(Me.GetValue(StatusProperty), String)
        End Get
        Set(value As String)
            SetValue(StatusProperty, value)
        End Set
    End Property

    Private WithEvents _backgroundWorker As System.ComponentModel.BackgroundWorker
    Private _isProcessing As Boolean = False

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        If Not String.IsNullOrEmpty(ScriptPath) Then
            Status = "Processing..."

            Try
                _backgroundWorker = New System.ComponentModel.BackgroundWorker

                ' Must be set before _export_ReportStatus calls ReportProgress, which otherwise
                ' throws InvalidOperationException.
                _backgroundWorker.WorkerReportsProgress = True
                _backgroundWorker.RunWorkerAsync(ScriptPath)
            Catch ex As Exception
                Status = ex.Message & vbNewLine & ex.StackTrace
            End Try
        Else
            Status = "No script specified. Unable to execute export."
        End If
    End Sub

    Private WithEvents _export As cExport

    ''' <summary>
    ''' Runs the export of the script on the worker thread. A failure raised here reaches
    ''' RunWorkerCompleted as e.Error, where reading e.Result rethrows it to the UI thread.
    ''' </summary>
    Private Sub _backgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _backgroundWorker.DoWork
        ' Set on the worker thread and read by ThisWindow_Closing on the UI thread; the Finally
        ' block clears it even when the export throws.
        _isProcessing = True
        Try
            _export = New cExport
            _export.set_Name(CType(e.Argument, String))
            If _export.BeginExport() Then
                e.Result = "Finished"
            Else
                e.Result = "Export failed."
            End If
        Finally
            _isProcessing = False
        End Try
    End Sub

    Private Sub _backgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles _backgroundWorker.ProgressChanged
        Status = CType(e.UserState, String)
    End Sub

    Private Sub _export_ReportStatus(ByRef status As String) Handles _export.ReportStatus
        ' The percentage is unused; the status text travels as UserState and is applied on the UI
        ' thread in ProgressChanged.
        _backgroundWorker.ReportProgress(0, status)
    End Sub

    Private Sub _backgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _backgroundWorker.RunWorkerCompleted

        Dim result As String = TryCast(e.Result, String)

        _export = Nothing
        ' A result other than "Finished" stays visible as Status and the window stays open, so the
        ' user can read why the export failed.
        If result IsNot Nothing AndAlso result <> "Finished" Then
            Status = result
        Else
            Me.Close()
        End If

    End Sub

    Private Sub ThisWindow_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        If _isProcessing Then
            Dim messageBoxResult As MessageBoxResult = MessageBox.Show("Are you sure you want to exit?", "Export still running", MessageBoxButton.YesNo)
            If messageBoxResult = System.Windows.MessageBoxResult.No Then
                e.Cancel = True
            End If
        End If
    End Sub

End Class
