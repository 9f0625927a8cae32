' Runs as a Windows service that wakes every five minutes and, once the configured refresh
' interval has passed since the last attempt, refreshes license files through a presenter. Before
' refreshing, it checks that a parent service, found by display name, is running. Each outcome and
' the buffered trace entries go to the event log. The timer handler, the last-attempt timestamp
' and a busy flag form the shared state that spaces refreshes apart. ServiceTraceListener turns
' buffered trace entries into indented text or a numbered log file.
Imports System.Text
Imports System.Diagnostics
Imports System.Timers
Imports SolbeLia.Library
Imports SolbeLia.Security.ServiceManager.LicenseController


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class RefreshService
   Inherits System.ServiceProcess.ServiceBase
   Private WithEvents _timer As Timers.Timer
   Private WithEvents _eventLog As EventLog
   Private _traceSource As TraceSource

   Private _logListener As LogTraceListener

#Region " Event constants "
   ''' <summary>
   ''' Also assigned as the service's ServiceName during component initialisation.
   ''' </summary>
   Private Const EVENT_LOG_SOURCE As String = "SolbeLia License Refresh Service"
   Private Const EVENT_LOG_NAME As String = "SolbeLia"
   Private _sessionGuid As Guid
#End Region

   ''' <summary>
   ''' Time of the last refresh attempt, whether or not it succeeded; each tick measures elapsed
   ''' minutes from here.
   ''' </summary>
   Private _lastSuccessTimeStamp As DateTime
   ''' <summary>
   ''' Set while a tick is being handled so that a tick arriving during a slow refresh returns at
   ''' once instead of overlapping.
   ''' </summary>
   Private _refreshing As Boolean


#Region " Registry keys "
   Private Const REFRESH_SERVICE_SUBKEY_NAME As String = "SOFTWARE\SolbeLia\Network License Manager"
#End Region

   <MTAThread()> _
   <System.Diagnostics.DebuggerNonUserCode()> _
   Shared Sub Main()
      Dim ServicesToRun() As System.ServiceProcess.ServiceBase
      ' Run blocks until the service control manager stops the service.
      ServicesToRun = New System.ServiceProcess.ServiceBase() {New RefreshService}
      System.ServiceProcess.ServiceBase.Run(ServicesToRun)
   End Sub

   Private Shared _domain As AppDomain = Nothing

   Protected Overrides Sub Dispose(disposing As Boolean)
      ' The timer is stopped before it is released so no Elapsed event fires during teardown.
      MyBase.Dispose(disposing)
      If _timer IsNot Nothing Then
         _timer.Stop()
         _timer.Dispose()
         _timer = Nothing
      End If
   End Sub

   Protected Overrides Sub OnStart(ByVal args() As String)
      Trace.Flush()

      ' Read only for the start message; each tick re-reads the setting, so a changed interval
      ' applies without a restart.
      Dim RefreshIntervalInMinutes As Integer = SettingsHelper.RefreshIntervalInMinutes

      ' Stamping now makes the first refresh wait a full interval. With an interval of 7 minutes,
      ' the 5-minute tick is skipped and the 10-minute tick refreshes, so the real spacing rounds
      ' up to the next 5-minute tick.
      UpdateLastSuccessTime()
      _refreshing = False

      ' Poll every 5 minutes (1 000 ms * 60 = 1 min.)
      _timer.Interval = 5 * 60 * 1000

      _timer.Enabled = True

      _timer.Start()

      Dim Message As String = String.Format("Service Start (refresh interval in minutes = {0})", RefreshIntervalInMinutes)
      _eventLog.WriteEntry(Message, EventLogEntryType.Information)

   End Sub


   ''' <summary>
   ''' Copies buffered listener entries into the event log when tracing is enabled, so a refresh or
   ''' stop leaves its trace readable there.
   ''' </summary>
   Private Sub DoTraceEntry()
      Dim IsTraceEnabled As Boolean = SettingsHelper.IsTraceEnabled

      If IsTraceEnabled Then
         _eventLog.WriteEntry("Trace is enabled. Writing trace in event log.", EventLogEntryType.Information)
         Try
            Dim Builder As New StringBuilder

            For Each LogEntry As LogEntry In _logListener.Entries
               Dim Message As String = LogEntry.ToString()

               ' Batches entries into messages under 20000 characters. With 19000 characters
               ' buffered and a 1500-character entry, the buffer is written first and a new batch
               ' starts with that entry.
               If Builder.Length + Message.Length < 20000 Then
                  Builder.AppendLine(Message)
               Else
                  _eventLog.WriteEntry(Builder.ToString(), EventLogEntryType.Information)
                  Builder.Clear()
                  Builder.AppendLine(Message)
               End If
            Next

            If Builder.ToString().Length > 0 Then
               _eventLog.WriteEntry(Builder.ToString(), EventLogEntryType.Information)
            End If

         Catch ex As Exception
            _eventLog.WriteEntry("Exception when trying to get trace:", EventLogEntryType.[Error])
            _eventLog.WriteEntry(ex.Message, EventLogEntryType.[Error])
         End Try

      Else
         _eventLog.WriteEntry("Trace is disabled", EventLogEntryType.Information)
      End If

      Trace.Flush()

   End Sub

   Protected Overrides Sub OnStop()
      Trace.Flush()
      Dim Message As String = "Service Stop"

      _eventLog.WriteEntry(Message, EventLogEntryType.Information)

      ' The timer is stopped before the trace dump so a refresh cannot start while the stop is
      ' being logged.
      _timer.[Stop]()
      _timer.Enabled = False

      DoTraceEntry()
   End Sub


   Private Sub _timer_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles _timer.Elapsed
      ' Ticks come every five minutes, but a refresh happens only when the elapsed time reaches
      ' the configured interval.
      If _refreshing Then
         Return
      End If

      _refreshing = True
      Dim CurrentTimeStamp As DateTime = DateTime.Now
      Dim ElapsedTimeInMinutes As Double = (CurrentTimeStamp - _lastSuccessTimeStamp).TotalMinutes
      Dim RefreshIntervalInMinutes As Integer = SettingsHelper.RefreshIntervalInMinutes

      If ElapsedTimeInMinutes >= RefreshIntervalInMinutes Then
         ' The timestamp is reset before the refresh runs, so a failed refresh also waits a full
         ' interval before the next try.
         UpdateLastSuccessTime()
         Dim Builder As New StringBuilder
         Builder.AppendLine("Refresh interval reached.")
         Builder.AppendLine(String.Format("Elapsed time in minutes: {0}", ElapsedTimeInMinutes))
         Builder.AppendLine(String.Format("Refresh interval in minutes: {0}", RefreshIntervalInMinutes))
         _eventLog.WriteEntry(Builder.ToString())

         Try
            DoRefresh()
         Catch ex As Exception
            _eventLog.WriteEntry("Exception when refreshing license:")
            _eventLog.WriteEntry(ex.Message)
            _eventLog.WriteEntry(ex.StackTrace)
         End Try
      ElseIf SettingsHelper.IsTraceEnabled Then
         ' Ticks that do not reach the interval are logged only when tracing is enabled, so the
         ' event log stays quiet otherwise.
         Dim Builder As New StringBuilder
         Builder.AppendLine("Refresh interval not reached.")
         Builder.AppendLine(String.Format("Elapsed time in minutes: {0}", ElapsedTimeInMinutes))
         Builder.AppendLine(String.Format("Refresh interval in minutes: {0}", RefreshIntervalInMinutes))
         _eventLog.WriteEntry(Builder.ToString())
      End If

      _refreshing = False
   End Sub


   Private Sub UpdateLastSuccessTime()
      _lastSuccessTimeStamp = DateTime.Now
   End Sub

   ''' <summary>
   ''' Matches on exact display name and returns the first match, or Nothing if there is no match or
   ''' enumeration throws. The caller owns and must dispose the returned controller.
   ''' </summary>
   Friend Function FindServiceByName(serviceName As String) As ServiceProcess.ServiceController
      Dim parentServices() As ServiceProcess.ServiceController = Nothing
      Dim found As ServiceProcess.ServiceController = Nothing
      Try
         parentServices = ServiceProcess.ServiceController.GetServices()
         Dim query = From s In parentServices Where s.DisplayName = serviceName Select s
         If query.Count > 0 Then
            found = query.First()
            Return found
         Else
            Return Nothing
         End If
      Catch ex As Exception
         Trace.WriteLine(ex)
         Return Nothing
      Finally
         If parentServices IsNot Nothing Then
            For Each Controller As ServiceProcess.ServiceController In parentServices
               ' Every controller from GetServices except the returned one is disposed here,
               ' including on the exception path.
               If Controller IsNot found Then
                  Controller.Dispose()
               End If
            Next
         End If
      End Try
   End Function

   ''' <summary>
   ''' Returns False when the service is missing; otherwise compares Status with Running and
   ''' disposes the controller.
   ''' </summary>
   Protected Overridable Function IsServiceRunning(name As String) As Boolean
      Dim Service As ServiceProcess.ServiceController = FindServiceByName(name)
      If Service Is Nothing Then
         Return False
      End If
      Try
         Return Service.Status = ServiceProcess.ServiceControllerStatus.Running
      Finally
         Service.Dispose()
      End Try
   End Function

   ''' <summary>
   ''' Writes exactly one summary event entry per call: a skip notice, success, or the exception
   ''' type and message at Error severity. It then dumps the trace.
   ''' </summary>
   Private Sub DoRefresh()
      Trace.Flush()

      Trace.TraceInformation("Refreshing licenses...")
      Dim ActivateForDays As Integer = SettingsHelper.ActivateForDays
      Dim ActivationServerUrl As String = SettingsHelper.ActivationServerUrl


      Dim NetworkLicenseManagerDisplayName As String = "GarneRia Software Network License Manager"

      Dim IsNetworkLicenseManagerRunning As Boolean = IsServiceRunning(NetworkLicenseManagerDisplayName)

      Dim EventType As EventLogEntryType = EventLogEntryType.Information
      Dim Builder As New StringBuilder

      ' When the parent service is not running, nothing is refreshed and the skip is logged at
      ' Information severity.
      If Not IsNetworkLicenseManagerRunning Then
         Dim Message As String = String.Format("Parent service '{0}' is not running. Skip license refresh.", NetworkLicenseManagerDisplayName)

         Trace.TraceInformation(Message)
         Builder.AppendLine(Message)
      Else
         Try
            Dim LicenseFilesPresenter As New LicenseFilesPresenter(ActivationServerUrl)
            LicenseFilesPresenter.Init()

            Dim ServerPort As Integer = SettingsHelper.ServerPort
            Dim ISVPort As Integer = SettingsHelper.ISVPort

            ' The presenter is built with the activation URL, initialised, then used for
            ' RefreshAll, UpdateLicenseFilePresenters and RereadISV in that order. Any exception
            ' stops the remaining calls.
            LicenseFilesPresenter.RefreshAll(ActivateForDays, ServerPort, ISVPort, True)
            LicenseFilesPresenter.UpdateLicenseFilePresenters()
            LicenseFilesPresenter.RereadISV()

            Dim Message As String = "Licenses refreshed successfully."
            EventType = EventLogEntryType.Information
            Builder.AppendLine(Message)

         Catch ex As Exception
            Trace.WriteLine(ex)
            EventType = EventLogEntryType.[Error]
            Builder.AppendLine(String.Format("Exception of type '{0}' occured while refreshing license.", ex.GetType().Name))
            Builder.AppendLine(ex.Message)

         End Try
      End If

      _eventLog.WriteEntry(Builder.ToString(), EventType)
      DoTraceEntry()

   End Sub

   Private Sub InitializeComponent()
      Me.ServiceName = EVENT_LOG_SOURCE

   End Sub

End Class

''' <summary>
''' Adds two text renderings of the inherited Entries collection.
''' </summary>
Public Class ServiceTraceListener
   Inherits LogTraceListener

   Public Function GetLog() As String
      Dim Builder As New StringBuilder
      Dim Counter As Integer = 0
      For Each LogEntry As LogEntry In Me.Entries
         Counter += 1
         ' Each indent level adds three spaces before the message.
         For i As Integer = 0 To LogEntry.Indent - 1
            Builder.Append("   ")
         Next
         Builder.AppendLine(LogEntry.Message)
      Next

      Return Builder.ToString()
   End Function

   ''' <summary>
   ''' Numbers each entry from 1 and writes the text to a new GUID-named .log file, overwriting
   ''' nothing, then returns the full path.
   ''' </summary>
   Public Function SaveLog(directory As String) As String
      Dim Builder As New StringBuilder
      Dim Counter As Integer = 0
      For Each LogEntry As LogEntry In Me.Entries
         Counter += 1
         Builder.AppendFormat("{0}: ", Counter)
         For i As Integer = 0 To LogEntry.Indent - 1
            Builder.Append("   ")
         Next
         Builder.AppendLine(LogEntry.Message)
      Next


      ' Generate unique file name and path
      Dim FileName As String = Guid.NewGuid().ToString() & ".log"
      Dim Path As String = directory
      ' Appends a separator only when missing, so "logs" and "logs\" both give "logs\<guid>.log"
      ' on Windows.
      If Not Path.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
         Path &= System.IO.Path.DirectorySeparatorChar
      End If

      If Not System.IO.Directory.Exists(Path) Then
         ' Missing directories are created so the write below does not fail.
         System.IO.Directory.CreateDirectory(Path)
      End If

      Dim PathFileName As String = Path & FileName

      Using Writer As New System.IO.StreamWriter(PathFileName, False)
         Writer.Write(Builder.ToString())
      End Using

      Return PathFileName
   End Function

End Class
