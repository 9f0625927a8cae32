' Watches a SolidWorks process and connects to it through COM. A timer created by Start polls for
' SLDWORKS processes on a thread-pool thread. It hands connection attempts and shutdown signals to
' the dispatcher captured at construction, and raises SolidWorksChanged on that dispatcher's
' thread when the connection is lost. Callers and the timer share the tracked Process under
' _processLock, while the SldWorks reference is read and written without it. Running instances are
' found in the Running Object Table under a moniker that names their process id. StartNewContext
' launches separate instances and wraps them in document contexts, and DisableAddins/EnableAddins
' switch startup add-ins in the current user's registry.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports Microsoft.Win32
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Threading
Imports System.Timers
Imports System.Windows.Threading

Namespace SolbeLia.SolidWorks.CadSession

    <CLSCompliant(False)> _
    Partial Public Class SolidWorksWatchDog : Implements IDisposable, ICadWatchdog
        ''' <summary>
        ''' Show commands passed as nCmdShow to ShowWindowAsync when StartNewContext places a new
        ''' instance's window.
        ''' </summary>
        Private Const SW_SHOWMAXIMIZED As Integer = 3
        Private Const SW_SHOWNORMAL As Integer = 1
        Private Const SW_MINIMIZE As Integer = 6
        Private Const SW_HIDE As Integer = &H0
        Private Declare Function ShowWindowAsync Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean

        ''' <summary>
        ''' OLE entry points that GetRunningSwInstance uses to enumerate the Running Object Table
        ''' and read moniker display names.
        ''' </summary>
        Private Declare Function CreateBindCtx Lib "ole32.dll" (ByVal reserved As UInteger, ByRef ppbc As ComTypes.IBindCtx) As Integer
        Private Declare Sub GetRunningObjectTable Lib "ole32.dll" (ByVal reserverd As Integer, ByRef prot As ComTypes.IRunningObjectTable)

        Private _revision As IComObjectRevision
        ''' <summary>
        ''' Always set by the constructor; Start reads its value as the timer period in
        ''' milliseconds.
        ''' </summary>
        Private _interval As Double?
        ''' <summary>
        ''' CurrentDispatcher belongs to the constructing thread, so that thread must process its
        ''' dispatcher queue for the BeginInvoke and Invoke work below to run.
        ''' </summary>
        Private _dispatcher As Dispatcher
        ''' <summary>
        ''' Auto-reset: each Set releases a single waiter on ShutdownCompleted and then resets.
        ''' </summary>
        Private _shutdownCompleted As New AutoResetEvent(False)
        Private _startupCompleted As New AutoResetEvent(False)
        ''' <summary>
        ''' Replaced and disposed by both the timer thread and callers, so every access goes through
        ''' _processLock.
        ''' </summary>
        Private _currentSwProcess As Process
        Private ReadOnly _processLock As New Object()

        Private Declare Function SetWindowPos Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, _
            ByVal cy As Integer, ByVal uFlags As UInteger) As Boolean


        ''' <summary>
        ''' Construct on the thread that should receive SolidWorksChanged and run connection
        ''' attempts.
        ''' </summary>
        Public Sub New(interval As Double, solidWorksRevisionToUse As IComObjectRevision)
            _interval = interval
            _dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
            _revision = solidWorksRevisionToUse
        End Sub

        Public Property RevisionToUse As Interfaces.Application.IComObjectRevision Implements ICadWatchdog.RevisionToUse
            Get
                Return _revision
            End Get
            Set(value As IComObjectRevision)
                ' Nothing is rejected because PathToSolidWorksExecutable reads _revision.ProgId.
                If value Is Nothing Then
                    Throw New ArgumentNullException("value")
                Else
                    _revision = value
                End If
            End Set
        End Property

        Public ReadOnly Property Dispatcher As System.Windows.Threading.Dispatcher
            Get
                Return _dispatcher
            End Get
        End Property

        Public ReadOnly Property ShutdownCompleted As System.Threading.WaitHandle Implements ICadWatchdog.ShutdownCompleted
            Get
                Return _shutdownCompleted
            End Get
        End Property

        Public ReadOnly Property StartupCompleted As System.Threading.WaitHandle Implements ICadWatchdog.StartupCompleted
            Get
                Return _startupCompleted
            End Get
        End Property

        ''' <summary>
        ''' Returns the first ROT entry whose display name is SolidWorks_PID_{n}, cast to SldWorks.
        ''' It returns Nothing if the ROT or enumerator is unavailable, no entry matches, or the
        ''' object is not a SldWorks. Callers pass a process id; for process 4120 the moniker sought
        ''' is SolidWorks_PID_4120.
        ''' </summary>
        Friend Shared Function GetRunningSwInstance(progId As Integer) As SldWorks
            Dim monikerName As String = String.Format("SolidWorks_PID_{0}", progId)

            'get the Running Object Table (ROT)
            Dim rot As IRunningObjectTable = Nothing
            GetRunningObjectTable(0, rot)

            If rot Is Nothing Then Return Nothing

            'enumerate all Rot entries
            Dim monikerEnumerator As IEnumMoniker = Nothing
            rot.EnumRunning(monikerEnumerator)

            If monikerEnumerator Is Nothing Then Return Nothing

            ' Start the enumeration from the first entry.
            monikerEnumerator.Reset()
            Dim fetched As IntPtr = IntPtr.Zero

            ' One-element buffer, because Next is asked for one moniker per call and returns 0
            ' while an entry was fetched.
            Dim monikers(0) As IMoniker
            While monikerEnumerator.Next(1, monikers, fetched) = 0
                Dim ctx As IBindCtx = Nothing
                ' GetDisplayName needs a bind context; if one cannot be created, that entry is
                ' skipped.
                CreateBindCtx(0, ctx)

                If ctx Is Nothing Then Continue While

                Dim runningObjectName As String = String.Empty
                monikers.First.GetDisplayName(ctx, Nothing, runningObjectName)
                If runningObjectName = monikerName Then
                    'found a match
                    'use the moniker to get a pointer to the required object
                    Dim runningObject As Object = Nothing
                    rot.GetObject(monikers.First, runningObject)

                    If runningObject IsNot Nothing Then
                        ' A match returns immediately, and TryCast yields Nothing if the object
                        ' does not implement SldWorks.
                        Return TryCast(runningObject, SldWorks)
                    End If
                End If
                ' Release this iteration's COM objects before fetching the next moniker.
                Marshal.ReleaseComObject(ctx)
                Marshal.ReleaseComObject(monikers(0))
            End While

            'Nothing found
            Return Nothing

        End Function


        ''' <summary>
        ''' True only when the tracked process is alive, a SldWorks reference exists, and a COM call
        ''' on it succeeds; RevisionNumber serves as a ping whose COMException means the server is
        ''' gone.
        ''' </summary>
        Public ReadOnly Property IsCadSessionAvailable As Boolean Implements ICadWatchdog.IsCadSessionAvailable
            Get
                SyncLock _processLock
                    If _currentSwProcess Is Nothing OrElse _currentSwProcess.HasExited Then Return False
                End SyncLock
                ' Local copy, because the timer thread may set _solidWorks to Nothing between the
                ' check and the call.
                Dim sw As SldWorks = _solidWorks
                If sw Is Nothing Then Return False

                Try
                    sw.RevisionNumber()
                    Return True
                Catch ex As COMException
                    Return False
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Clearing the connection makes the first tick attempt to connect. Because _timer is
        ''' WithEvents, assigning a new timer moves the Elapsed handler onto it, and it keeps firing
        ''' every interval on pool threads.
        ''' </summary>
        Public Sub Start()
            _solidWorks = Nothing
            If _timer IsNot Nothing Then _timer.Dispose()
            _timer = New System.Timers.Timer(_interval.Value)
            _timer.Enabled = True
        End Sub

        Private _solidWorks As SldWorks

        Public ReadOnly Property SolidWorks As SldWorks
            Get
                Return _solidWorks
            End Get
        End Property

        Public Event SolidWorksChanged As EventHandler

        ''' <summary>
        ''' Re-invokes itself synchronously on the dispatcher thread, so subscribers always run
        ''' there; Invoke blocks the timer thread until the handlers return.
        ''' </summary>
        Protected Overridable Sub OnSolidWorksChanged(e As EventArgs)
            If Dispatcher.Thread Is System.Threading.Thread.CurrentThread Then
                RaiseEvent SolidWorksChanged(Me, e)
            Else
                Dispatcher.Invoke(New Action(Of EventArgs)(AddressOf OnSolidWorksChanged), e)
            End If
        End Sub

        Private WithEvents _timer As System.Timers.Timer

        ''' <summary>
        ''' Each tick has three outcomes. With no process, it signals shutdown and drops the tracked
        ''' process. With a process but no connection, it queues a connection attempt. When
        ''' connected, it pings through GetProcessID and tracks the matching Process.
        ''' </summary>
        Private Sub _timer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles _timer.Elapsed

            'find processes
            Dim processes As IEnumerable(Of Process) = Process.GetProcessesByName("SLDWORKS")
            ' Every Process returned here must be disposed unless it becomes _currentSwProcess;
            ' this branch has none to dispose.
            If processes.Count = 0 Then
                ' Queued without waiting, so the trace and the shutdown signal happen later on the
                ' dispatcher thread.
                _dispatcher.BeginInvoke(Sub()
                                            Trace.WriteLine("Solidworks is not running.", Me.GetType.Name)
                                            _shutdownCompleted.Set()
                                        End Sub)
                SyncLock _processLock
                    If _currentSwProcess IsNot Nothing Then
                        _currentSwProcess.Dispose()
                        _currentSwProcess = Nothing
                    End If
                End SyncLock
                Return
            End If

            'SLDWORKS.exe is running.
            'Try to connect to it
            If _solidWorks Is Nothing Then
                Trace.WriteLine("SolidWorks seems to be running.", Me.GetType.Name)
                ' The connection attempt runs on the dispatcher thread; this tick returns without
                ' waiting for its result.
                _dispatcher.BeginInvoke(Sub()
                                            Call TryConnectToSolidWorks(False)
                                        End Sub)
                DisposeUntracked(processes)
                Return
            End If

            Try
                Trace.WriteLine("Pinging SolidWorks.", Me.GetType.Name)
                'Try to ping SW
                Dim id As Integer = _solidWorks.GetProcessID()
                'get the running Process
                Dim found As Process = processes.Where(Function(p) p.Id = id).First
                SyncLock _processLock
                    ' Swap only when the id changed, so the Process already tracked stays alive
                    ' and keeps its identity for DisposeUntracked.
                    If _currentSwProcess Is Nothing OrElse _currentSwProcess.Id <> id Then
                        If _currentSwProcess IsNot Nothing Then _currentSwProcess.Dispose()
                        _currentSwProcess = found
                    End If
                End SyncLock
            Catch ex As Exception
                'SolidWorks went down
                Trace.WriteLine("Failed to get SolidWorks process Id.", Me.GetType.Name)
                ' Any failure clears the connection, notifies subscribers on the dispatcher
                ' thread, and signals ShutdownCompleted.
                _solidWorks = Nothing
                OnSolidWorksChanged(EventArgs.Empty)
                _shutdownCompleted.Set()
            End Try
            DisposeUntracked(processes)
        End Sub

        ''' <summary>
        ''' Disposes every Process in the list except the tracked one. The comparison is by
        ''' reference, so a fresh Process instance for the tracked id is still disposed.
        ''' </summary>
        Private Sub DisposeUntracked(processes As IEnumerable(Of Process))
            SyncLock _processLock
                For Each p As Process In processes
                    If p IsNot _currentSwProcess Then p.Dispose()
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' Resolves the executable in two HKCR lookups: the default value of {ProgId}\CLSID gives
        ''' the CLSID, and the default value of CLSID\{that CLSID}\LocalServer32 gives the path. The
        ''' registry view follows OS bitness, so a 64-bit OS is read through the 64-bit view even
        ''' from a 32-bit process.
        ''' </summary>
        Private ReadOnly Property PathToSolidWorksExecutable As String
            Get
                Dim hkcr As RegistryKey
                If Environment.Is64BitOperatingSystem Then
                    hkcr = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.ClassesRoot, RegistryView.Registry64)
                Else
                    hkcr = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.ClassesRoot, RegistryView.Registry32)
                End If

                'fetch the CLSID for the ProgID that we're interested in
                Dim clsid As String
                Using progIdKey As RegistryKey = hkcr.OpenSubKey(String.Format("{0}\CLSID", _revision.ProgId), False)
                    clsid = CStr(progIdKey.GetValue(Nothing))
                End Using

                'get the path to the executable
                Dim pathToExe As String
                Using clsidKey As RegistryKey = hkcr.OpenSubKey(String.Format("CLSID\{0}\LocalServer32", clsid), False)
                    pathToExe = CStr(clsidKey.GetValue(Nothing))
                End Using
                Return pathToExe
            End Get
        End Property


        ''' <summary>
        ''' Launches a separate instance and polls the ROT every 50 ms until that process registers
        ''' or exits; it returns Nothing on exit. A hidden launch is minimized, a maximized launch
        ''' is maximized while the previous context's window is restored to normal, and otherwise
        ''' the window is placed at 0,0 with the given size. The result is a DocumentContext
        ''' registered with its own DocumentContextService.
        ''' </summary>
        Public Function StartNewContext(hidden As Boolean, maximizeWindow As Boolean, windowWidth As Integer, windowHeight As Integer, previousContext As IDocumentContext) _
        As IDocumentContext Implements ICadWatchdog.StartNewContext

            Dim processStartInfo As New ProcessStartInfo(PathToSolidWorksExecutable)
            processStartInfo.Arguments = "/B" 'Make SW not load splash and start instantly

            If hidden Then
                processStartInfo.WindowStyle = ProcessWindowStyle.Hidden
                processStartInfo.CreateNoWindow = True
            ElseIf maximizeWindow Then
                processStartInfo.WindowStyle = ProcessWindowStyle.Maximized
            End If
            ' CreateNoWindow only takes effect with UseShellExecute off.
            processStartInfo.UseShellExecute = False

            Dim newProcessStarted As Process = Process.Start(processStartInfo)
            While True
                Dim newSwSess As SldWorks = GetRunningSwInstance(newProcessStarted.Id)
                If newSwSess Is Nothing Then
                    System.Threading.Thread.Sleep(50)
                Else
                    ' Frame().GetHWnd() gives the main window handle that the window calls below
                    ' act on.
                    Dim newSWHWnd As New IntPtr(CType(newSwSess.Frame(), Frame).GetHWnd())
                    If hidden Then
                        Call ShowWindowAsync(newSWHWnd, SW_MINIMIZE)
                    ElseIf maximizeWindow Then
                        Call ShowWindowAsync(newSWHWnd, SW_SHOWMAXIMIZED)
                        If previousContext IsNot Nothing Then
                            ' previousContext is expected to be a DocumentContext so its
                            ' SolidWorks frame handle can be read.
                            Dim prevCtx As DocumentContext = TryCast(previousContext, DocumentContext)
                            Call ShowWindowAsync(New IntPtr(CType(prevCtx.SolidWorks.Frame(), Frame).GetHWnd()), SW_SHOWNORMAL)
                        End If
                    Else
                        Call SetWindowPos(newSWHWnd, IntPtr.Zero, 0, 0, windowWidth, windowHeight, &H4)
                    End If

                    ' Declared before the service so the callback below can capture it. The
                    ' callback checks for Nothing because the service exists before result is
                    ' assigned.
                    Dim result As IDocumentContext = Nothing
                    Dim ctxSrv As DocumentContextService = Nothing
                    ' The first callback always answers False. The second answers True only for
                    ' result's context type, and before answering it removes and disposes result,
                    ' exits this instance and waits for its process to end.
                    ctxSrv = New DocumentContextService(Function(t As DocumentContextType) False, Function(t)
                                                                                                      If result Is Nothing OrElse t <> result.ContextType Then
                                                                                                          Return False
                                                                                                      Else
                                                                                                          ctxSrv.RemoveContext(result)
                                                                                                          result.Dispose()
                                                                                                          Call newSwSess.ExitApp()
                                                                                                          newSwSess = Nothing
                                                                                                          newProcessStarted.WaitForExit()
                                                                                                          newProcessStarted.Dispose()
                                                                                                          Return True
                                                                                                      End If
                                                                                                  End Function)
                    result = New DocumentContext(newSwSess, ctxSrv)
                    ctxSrv.AddContext(result)
                    Return result
                End If
                ' Checked after a failed lookup, so a launch that dies before registering ends the
                ' loop instead of polling forever.
                If newProcessStarted.HasExited Then
                    newProcessStarted.Dispose()
                    Exit While
                End If
            End While
            Return Nothing
        End Function

        ''' <summary>
        ''' Starts an instance, tracks it as the watched process, and blocks the caller. It retries
        ''' TryConnectToSolidWorks every 500 ms, returning True on connection or False once the
        ''' process is gone or no longer tracked; there is no other exit.
        ''' </summary>
        Public Function TryStartCadSession(maximizeWindow As Boolean) As Boolean Implements ICadWatchdog.TryStartCadSession
            Dim processStartInfo As New ProcessStartInfo(PathToSolidWorksExecutable)
            processStartInfo.UseShellExecute = False
            Dim started As Process = Process.Start(processStartInfo)
            SyncLock _processLock
                _currentSwProcess = started
            End SyncLock
            Trace.WriteLine("Process started")

            While True
                Dim connected As Boolean = TryConnectToSolidWorks(maximizeWindow)
                If connected Then
                    Return True
                Else
                    'Wait a while
                    System.Threading.Thread.Sleep(500)
                    SyncLock _processLock
                        ' The timer may have cleared or replaced the tracked process meanwhile;
                        ' either case, or an exit, ends the attempt.
                        If _currentSwProcess Is Nothing OrElse _currentSwProcess.HasExited Then
                            If _currentSwProcess IsNot Nothing Then _currentSwProcess.Dispose()
                            _currentSwProcess = Nothing
                            Return False
                        End If
                    End SyncLock
                End If
            End While
        End Function

        'Do not change; see 'Dispose'
        Private disposedValue As Boolean

        'do not change; see 'Dispose'
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Disabling the timer stops new ticks, though a tick already running still finishes.
            ' Dispose(False) only marks the object disposed.
            If Not Me.disposedValue Then
                If disposing Then
                    If _timer IsNot Nothing Then _timer.Enabled = False
                    _timer = Nothing
                End If
            End If
            Me.disposedValue = True
        End Sub


        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code. Put cleanup code in 'Dispose' above.
            Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Under HKCU Software\SolidWorks\AddInsStartup, each subkey whose default value is the
        ''' DWORD 1 is set to 0 and its name collected. Other values and kinds are left alone. With
        ''' subkeys A=1 and B=0, only A is switched off and {A} is returned for EnableAddins.
        ''' </summary>
        Public Function DisableAddins() As IEnumerable(Of String) Implements ICadWatchdog.DisableAddins
            Const addinsStartup As String = "Software\SolidWorks\AddInsStartup"
            Dim addins As New List(Of String)

            'find which addins are enabled for SW Instances running from here
            'and disable them as required
            'Keep the list of enabled addins for later re-enabling
            Using addinsKey As RegistryKey = Registry.CurrentUser.OpenSubKey(addinsStartup)
                Dim addinIds() As String = addinsKey.GetSubKeyNames()
                For Each addinId As String In addinIds
                    Using addinKey As RegistryKey = addinsKey.OpenSubKey(addinId, True)
                        ' The kind is checked first, so CInt never sees a non-DWORD value; AndAlso
                        ' short-circuits.
                        If addinKey.GetValueKind(String.Empty) = RegistryValueKind.DWord AndAlso CInt(addinKey.GetValue(String.Empty)) = 1 Then

                            addins.Add(addinId)
                            'Disable add-in
                            addinKey.SetValue(String.Empty, 0, RegistryValueKind.DWord)
                        End If
                    End Using
                Next
            End Using
            Return addins
        End Function

        ''' <summary>
        ''' Sets the default value of each listed subkey to the DWORD 1 regardless of its current
        ''' state, so repeated or duplicate ids give the same result.
        ''' </summary>
        Public Sub EnableAddins(addins As IEnumerable(Of String)) Implements ICadWatchdog.EnableAddins
            Const addinsStartup As String = "Software\SolidWorks\AddInsStartup"

            Using addinsKey As RegistryKey = Registry.CurrentUser.OpenSubKey(addinsStartup, True)
                For Each addinId As String In addins
                    Using addinKey As RegistryKey = addinsKey.OpenSubKey(addinId, True)
                        addinKey.SetValue(String.Empty, 1, RegistryValueKind.DWord)
                    End Using
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Pauses or resumes polling without replacing the timer; before Start, reading gives False
        ''' and setting has no effect.
        ''' </summary>
        Public Property IsEnabled As Boolean Implements ICadWatchdog.IsEnabled
            Get
                Return _timer IsNot Nothing AndAlso _timer.Enabled
            End Get
            Set(value As Boolean)
                If _timer IsNot Nothing Then _timer.Enabled = value
            End Set
        End Property
    End Class

End Namespace
