Partial Public Class RefreshService

   'Required by the Component Designer
   Private components As System.ComponentModel.IContainer

   Public Sub New()
      MyBase.New()

      'This call is required by the Component Designer.
      InitializeComponent()

      Me.components = New System.ComponentModel.Container()
      Me._eventLog = New System.Diagnostics.EventLog()
      Me._eventLog.Log = EVENT_LOG_NAME
      Me._eventLog.Source = EVENT_LOG_SOURCE
      Me._timer = New System.Timers.Timer()
      Me._logListener = New ServiceTraceListener()
      Trace.Listeners.Add(Me._logListener)
   End Sub

End Class
