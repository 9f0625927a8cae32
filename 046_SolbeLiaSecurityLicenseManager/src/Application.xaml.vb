' Starts the program in one of two modes. With a single "-stop" or "-start" argument it drives the
' service through the ServicePresenter resource and shuts down without opening a window. Otherwise
' it upgrades saved settings, initializes the presenter and opens Window1. A LogTraceListener is
' attached to the global Trace and to a named TraceSource at startup, then detached and disposed
' on exit, and dispatcher exceptions are shown in a message box instead of ending the process.
Imports System.Linq
Imports System.Threading
Imports System.ServiceProcess
Imports System.Windows
Imports SolbeLia.Library

''' <summary>
''' Interaction logic for Application.xaml
''' </summary>
Partial Public Class Application
    Inherits System.Windows.Application

    Dim _logListener As LogTraceListener
    Dim _traceSource As System.Diagnostics.TraceSource

    Private Sub Application_Exit(sender As Object, e As ExitEventArgs) Handles Me.Exit

        My.Settings.Save()
        If _logListener IsNot Nothing Then
            ' Removed from the shared listener list before disposal so that later Trace calls do
            ' not write into a disposed listener.
            System.Diagnostics.Trace.Listeners.Remove(_logListener)
            _logListener.Dispose()
            _logListener = Nothing
        End If

    End Sub

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup

        ' Hooked first so that exceptions thrown by the rest of startup already reach the message
        ' box.
        AddHandler Dispatcher.UnhandledException, AddressOf UnhandledException

        _logListener = New LogTraceListener()
        _traceSource = New System.Diagnostics.TraceSource("Network License Manager", System.Diagnostics.SourceLevels.All)

        System.Diagnostics.Trace.Listeners.Add(_logListener)
        _traceSource.Listeners.Add(_logListener)


        ' If a command line arg is passed, do not attempt to run as a service manager
        If e.Args.Count = 1 Then
            ' Only exactly "-stop" or "-start" is acted on; any other single argument, and zero or
            ' several arguments, fall through to the normal windowed startup.
            Select Case e.Args.First
                Case "-stop"
                    Dim presenter = CType(Me.Resources("ServicePresenter"), ServicePresenter)
                    presenter.StopRLMService()

                    Dim rlm As ServiceController
                    ' Polls every 100 ms with no attempt limit; the process only shuts down once
                    ' the service status reads Stopped.
                    While True
                        rlm = presenter.GetRlmService()
                        If rlm.Status = ServiceProcess.ServiceControllerStatus.Stopped Then
                            Exit While
                        Else
                            Thread.Sleep(100)
                        End If
                    End While

                    Me.Shutdown()
                    Return
                Case "-start"
                    Dim presenter = CType(Me.Resources("ServicePresenter"), ServicePresenter)
                    presenter.StartRLMService(False)
                    Me.Shutdown()
                    Return
            End Select
        End If

        ' Upgrade carries stored values over from an earlier application version; clearing the
        ' flag and saving makes this happen only on the first run after such a change.
        If My.Settings.UpdateRequired Then
            My.Settings.Upgrade()
            My.Settings.UpdateRequired = False
            My.Settings.Save()
        End If

        Dim servicePresenter = CType(Me.Resources("ServicePresenter"), ServicePresenter)
        servicePresenter.Initialize()

        Dim win = New Window1()
        win.Show()

    End Sub

    Private Sub UnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs)
        Dim builder As New Text.StringBuilder()
        builder.AppendLine("Unhandled exception occured:")
        builder.AppendLine()
        builder.Append(e.Exception.ToString())

        MessageBox.Show(builder.ToString, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        ' Marking the exception handled keeps the dispatcher running, so the app continues after
        ' the dialog is closed.
        e.Handled = True
    End Sub

    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
