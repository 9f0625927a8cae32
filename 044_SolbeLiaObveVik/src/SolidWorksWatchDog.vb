' Polls on a timer for a running SLDWORKS process, attaches to its COM application object, and
' reports each attach or detach through SolidWorksChanged on the dispatcher thread captured at
' construction. Start clears any instance and enables the timer. Each tick disables the timer and
' queues TryConnectToSolidWorks on the dispatcher, which either stores the instance and raises the
' event or re-enables the timer. When SolidWorks sends DestroyNotify, the instance is cleared, the
' event is raised and polling resumes. TryStartSolidWorks launches the registered local server
' when no instance is active.
Imports SolbeLia.EnterpriseLibrary

Namespace SolbeLia.ObveVik

	''' <summary>
	''' Watchdog that monitors for SolidWorks startup/shutdown.
	''' </summary>
	Friend Class SolidWorksWatchDog
		Implements IDisposable

#Region "Private Members"

		''' <summary>
		''' Taken from the constructing thread; connection attempts and SolidWorksChanged both run
		''' on this dispatcher's thread.
		''' </summary>
		Dim _dispatcher As Windows.Threading.Dispatcher

		''' <summary>
		''' Declared WithEvents so DestroyNotify from the attached instance reaches the handler
		''' below; it is Nothing while nothing is attached.
		''' </summary>
		Dim WithEvents _solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks

		Friend Event SolidWorksChanged As EventHandler

		''' <summary>
		''' Disabled while an attempt is queued or an instance is attached, and re-enabled whenever
		''' polling should resume.
		''' </summary>
		Dim WithEvents _timer As Timers.Timer

#End Region

#Region "Public Interface"

		Sub New(ByVal interval As Double)
			_timer = New Timers.Timer(interval)
			' CurrentDispatcher creates a dispatcher for this thread if it has none, so construct
			' the watchdog on the thread that should receive events.
			_dispatcher = Windows.Threading.Dispatcher.CurrentDispatcher
		End Sub

		Public ReadOnly Property Dispatcher As Windows.Threading.Dispatcher
			Get
				Return _dispatcher
			End Get
		End Property


		''' <summary>
		''' The first connection attempt happens after one full interval, not immediately.
		''' </summary>
		Public Sub Start()
			_solidWorks = Nothing
			_timer.Enabled = True
		End Sub


		Friend ReadOnly Property SolidWorks As Global.SolidWorks.Interop.sldworks.SldWorks
			Get
				Return _solidWorks
			End Get
		End Property

#End Region

#Region "Private Methods"

		Protected Overridable Sub OnSolidWorksChanged(e As EventArgs)
			' Off the dispatcher thread the call re-queues itself asynchronously, so handlers
			' never run on a timer thread.
			If Dispatcher.Thread Is Threading.Thread.CurrentThread Then
				RaiseEvent SolidWorksChanged(Me, e)
			Else
				Dispatcher.BeginInvoke(New Action(Of EventArgs)(AddressOf OnSolidWorksChanged), e)
			End If
		End Sub


		Private Sub _timer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles _timer.Elapsed
			' Stopping the timer first keeps ticks from piling up while the queued attempt waits
			' on the dispatcher.
			_timer.Enabled = False
			Dispatcher.BeginInvoke(New Action(AddressOf TryConnectToSolidWorks))
		End Sub


		Public Function TryConnectToSolidWorks() As Boolean
			Try

				' A process-name check runs before the COM lookup; with no process, polling simply
				' resumes.
				Dim processes As Process() = Process.GetProcessesByName("SLDWORKS")
				If (processes.Length = 0) Then
					_timer.Enabled = True
					Return False
				End If

				Logging.LogVerbose("Watchdog: Trying to get SolidWorks instance.", Me.GetType().Name)
				' GetActiveObject throws when nothing is registered under the ProgID; that lands
				' in the Catch below, which resumes polling.
				_solidWorks = TryCast(Runtime.InteropServices.Marshal.GetActiveObject("SldWorks.Application"), Global.SolidWorks.Interop.sldworks.SldWorks)
				If (_solidWorks IsNot Nothing) Then
					Logging.LogVerbose("Watchdog: SolidWorks instance found.", Me.GetType().Name)
					_timer.Enabled = False
					OnSolidWorksChanged(EventArgs.Empty)
					Return True
				End If

			Catch ex As Exception
				Logging.LogError("Watchdog: Failed to get SolidWorks instance.", Me.GetType().Name)
				_timer.Enabled = True
			End Try

			Return False
		End Function


		Public Function TryStartSolidWorks() As Boolean
			Try
				' This call is only a probe: if any object is registered, the method connects
				' through the normal path.
				Dim obj = Runtime.InteropServices.Marshal.GetActiveObject("SldWorks.Application")
				Return TryConnectToSolidWorks()
			Catch ex As Runtime.InteropServices.COMException
				' Only this COM error code leads to a launch attempt; any other COM error is
				' rethrown below.
				If ex.ErrorCode = -2147221021 Then
					Try
						Dim classesRootKey As Microsoft.Win32.RegistryKey
						Dim clsid As String
						Dim p As Process
						Dim psi As ProcessStartInfo
						Dim serverPath As String
						Dim progId As String

						'Get the progId
						Using ProgIdKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\SolbeLia\ObveVik 6\General", False)
							If ProgIdKey IsNot Nothing Then
								' A per-user setting can name a different ProgID; a missing key or
								' empty value falls back to the default.
								progId = CStr(ProgIdKey.GetValue("SolidWorksProgIdToUse", "SldWorks.Application"))
								ProgIdKey.Close()
							End If
						End Using

						If (String.IsNullOrEmpty(progId)) Then
							progId = "SldWorks.Application"
						End If

						'get the clsid for the progId
						If (Environment.Is64BitOperatingSystem) Then
							' On a 64-bit OS the 64-bit registry view is read even from a 32-bit
							' process.
							classesRootKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.ClassesRoot, Microsoft.Win32.RegistryView.Registry64)
						Else
							classesRootKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.ClassesRoot, Microsoft.Win32.RegistryView.Registry32)
						End If

						' The chain is ProgID, then the default value of ProgID\CLSID, then the
						' executable path in CLSID\{clsid}\LocalServer32.
						Using ProgIdClsidKey = classesRootKey.OpenSubKey(String.Format("{0}\CLSID", progId), False)
							clsid = CStr(ProgIdClsidKey.GetValue(Nothing))
							ProgIdClsidKey.Close()
						End Using

						Using ClsidLocalServerKey = classesRootKey.OpenSubKey(String.Format("CLSID\{0}\LocalServer32", clsid), False)
							serverPath = CStr(ClsidLocalServerKey.GetValue(Nothing))
						End Using
						classesRootKey.Dispose()

						psi = New ProcessStartInfo(serverPath)
						p = Process.Start(psi)

						' Waits while the launched server runs, checking every second and blocking
						' the calling thread; returns False once it ends without registering. Any
						' other COM error goes to the outer handler, which returns False.
						Using p
							While p IsNot Nothing AndAlso Not p.HasExited
								Try
									Dim obj = Runtime.InteropServices.Marshal.GetActiveObject("SldWorks.Application")
									If (obj IsNot Nothing) Then
										Return TryConnectToSolidWorks()
									End If
								Catch exCom As Runtime.InteropServices.COMException
									If exCom.ErrorCode = -2147221021 Then
										Threading.Thread.Sleep(1000)
									Else
										Throw
									End If
								End Try
							End While
						End Using
						Return False
					Catch exInner As Exception
						Logging.LogVerbose(exInner.ToString, Me.GetType().Name)
						Return False
					End Try
				End If

				Throw
			End Try
		End Function


		''' <summary>
		''' The instance is cleared before the event is raised, so handlers reading SolidWorks see
		''' Nothing.
		''' </summary>
		Private Function _solidWorks_DestroyNotify() As Integer Handles _solidWorks.DestroyNotify
			Logging.LogVerbose("Watchdog: SolidWorks is being destroyed.", Me.GetType().Name)
			_solidWorks = Nothing
			OnSolidWorksChanged(EventArgs.Empty)
			_timer.Enabled = True
			Return 0
		End Function

#End Region

#Region "IDisposable"

		Private disposedValue As Boolean

		' IDisposable
		Protected Overridable Sub Dispose(disposing As Boolean)
			' Only the first Dispose(True) stops and releases the timer; later calls change
			' nothing.
			If Not Me.disposedValue Then
				If disposing Then
					_timer.Enabled = False
					_timer.Dispose()
					_solidWorks = Nothing
				End If
			End If
			Me.disposedValue = True
		End Sub

		' This code added by Visual Basic to correctly implement the disposable pattern.
		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

#End Region

	End Class
End Namespace
