' Polls on a timer for a running SLDWORKS process and, when one exists, attaches to the registered
' SldWorks.Application COM object, then stops polling until that instance reports it is being
' destroyed. At that point it clears the reference and resumes polling. Each connect and
' disconnect raises SolidWorksChanged on the dispatcher thread that constructed the watchdog.
' Nothing happens until Start is called, and Dispose stops and releases the timer.
Imports System.Threading

Namespace SolbeLia.AutomateWorks
    Friend Class SolidWorksWatchDog
        Implements IDisposable

        Private _dispatcher As Windows.Threading.Dispatcher
        Private WithEvents _solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks
        Friend Event SolidWorksChanged As EventHandler
        Private WithEvents _timer As Timers.Timer

        Public Sub New(ByVal interval As Double)
            _timer = New Timers.Timer(interval)
            ' Captures the constructing thread's dispatcher, so construct this on the thread that
            ' should receive SolidWorksChanged.
            _dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
        End Sub

        Public ReadOnly Property Dispatcher() As Windows.Threading.Dispatcher
            Get
                Return _dispatcher
            End Get
        End Property

        Public Sub Start()
            _timer.Enabled = True
            ' Tries once right away, so an already running instance is found without waiting a
            ' full interval.
            TryConnectToSolidWorks()
        End Sub

        Friend ReadOnly Property SolidWorks() As Global.SolidWorks.Interop.sldworks.SldWorks
            Get
                Return _solidWorks
            End Get
        End Property

        Protected Overridable Sub OnSolidWorksChanged(ByVal e As EventArgs)
            If Dispatcher.Thread Is Thread.CurrentThread Then
                RaiseEvent SolidWorksChanged(Me, e)
            Else
                ' Timer callbacks arrive on a pool thread, so this re-posts the same method
                ' asynchronously; the event is raised later, when the dispatcher thread runs it.
                Dispatcher.BeginInvoke(New Action(Of EventArgs)(AddressOf OnSolidWorksChanged), e)
            End If
        End Sub

        Private Sub _timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _timer.Elapsed
            TryConnectToSolidWorks()
        End Sub

        Private Sub TryConnectToSolidWorks()
            Try
                Dim solidWorksProcesses As Process() = Process.GetProcessesByName("SLDWORKS")
                If (solidWorksProcesses.Length > 0) Then
                    Trace.WriteLine("Watchdog: Trying to get SolidWorks instance.")
                    ' GetActiveObject throws while no instance is registered yet; the Catch below
                    ' re-enables the timer so the next tick retries.
                    _solidWorks = TryCast(Runtime.InteropServices.Marshal.GetActiveObject("SldWorks.Application"), Global.SolidWorks.Interop.sldworks.SldWorks)
                    If (Not _solidWorks Is Nothing) Then
                        Trace.WriteLine("Watchdog: SolidWorks instance found.")
                        ' Polling stops once connected; only DestroyNotify turns it back on.
                        _timer.Enabled = False
                        OnSolidWorksChanged(EventArgs.Empty)
                    End If
                End If
            Catch ex As Exception
                Trace.WriteLine("Watchdog: Failed to get SolidWorks instance.")
                _timer.Enabled = True
            End Try
        End Sub

        Private Function _solidWorks_DestroyNotify() As Integer Handles _solidWorks.DestroyNotify
            Trace.WriteLine("Watchdog: SolidWorks is being destroyed.")
            _solidWorks = Nothing
            OnSolidWorksChanged(EventArgs.Empty)
            ' Restarts polling so a newly launched instance is picked up.
            _timer.Enabled = True
            Return 0
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    _timer.Enabled = False
                    _timer.Dispose()
                    _timer = Nothing
                    _dispatcher = Nothing
                    _solidWorks = Nothing
                End If
            End If
            ' Set even when disposing is False, so later calls do nothing.
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
End Namespace
