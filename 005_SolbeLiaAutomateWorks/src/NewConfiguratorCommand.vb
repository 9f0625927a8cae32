' Always-enabled menu command that starts Excel and creates one workbook in it. Each step runs as
' a task on the application's queue. Four closures share the adapter and one attempt counter. The
' start task leads to workbook creation, or, if startup fails to connect, to a reconnect loop.
' Reconnect and create each retry with a 1500 ms pause until the counter runs out. Every path ends
' by enqueueing the completion task, which disposes the adapter.
Imports System.Threading
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library.Application
Public Class NewConfiguratorCommand
    Inherits ApplicationMenuItem


    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)
    End Sub


    Public Sub New(applicationPresenter As IApplicationPresenter,
                   localizationPath As String)
        MyBase.New(applicationPresenter, localizationPath)
    End Sub


    Protected Overrides Sub UpdateState()
        MyBase.UpdateState()
        ' Enabled whatever the base state computed.
        CanExecute= true
    End Sub

    ''' <summary>
    ''' A System.Timers.Timer repeats by default, so it is stopped and disposed inside the handler
    ''' to make the callback fire once. The time is in milliseconds. The callback runs on a timer
    ''' thread, not the caller's, and here each callback only enqueues a task.
    ''' </summary>
    Public Shared Sub Delay(ByVal callback As Action, ByVal time As Double)
        Dim timer As Timers.Timer
        timer = New Timers.Timer(time)
        AddHandler timer.Elapsed, Sub(s As Object, e As Timers.ElapsedEventArgs)
                                      timer.Stop()
                                      timer.Dispose()
                                      callback.Invoke()
                                  End Sub
        timer.Start()
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

#Region "Try to connect"
        ' Throws InvalidCastException if the application is not this project's Application type.
        Dim iApp = DirectCast(ApplicationPresenter.Application, Application)
        Dim mAdapter = New ExcelAdapter
        ' With 15 attempts, the counter drops 15→14→…→0, one step per failure. The phase gives up
        ' on the 15th failure, after 14 pauses of 1.5 s, so about 21 s of waiting in total.
        Dim mAttempts = 15
        Dim mDelay As Double = 1500
        ' A single counter is shared by the reconnect and create phases. It is reset to mAttempts
        ' after a successful connect, so each phase gets its own full budget.
        Dim mReconnectionAttempts = mAttempts

        Dim mCompletion As SolbeLia.Library.Application.ApplicationBase.TaskDelegate
        ' Last task of every path, whether it succeeds or gives up; the adapter is nulled
        ' afterwards.
        mCompletion = Sub(t As CancellationToken)
                          mAdapter.Dispose()
                          mAdapter = Nothing
                          DoEvents()
                      End Sub

        Dim mCreateWorkbook As SolbeLia.Library.Application.ApplicationBase.TaskDelegate
        mCreateWorkbook = Sub(t As CancellationToken)
                              Try
                                  Trace.WriteLine(String.Format("Workbook creationn attempt {0}", mReconnectionAttempts))
                                  ' The new workbook is disposed at once; only successful creation
                                  ' matters here. Only COMException is retried; any other
                                  ' exception escapes the task.
                                  mAdapter.CreateWorkbook().Dispose()
                                  iApp.EnqueueTask(mCompletion, "Complete connection", Nothing, Nothing, False, False)
                              Catch ex As System.Runtime.InteropServices.COMException
                                  mReconnectionAttempts -= 1
                                  ' On the 15th failure, completion is queued before the message
                                  ' box, so disposal is scheduled even while the dialog is open.
                                  If mReconnectionAttempts = 0 Then
                                      iApp.EnqueueTask(mCompletion, "Complete connection", Nothing, Nothing, False, False)
                                      System.Windows.MessageBox.Show("Failed to create worksheet in Excel.", "Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
                                  Else
                                      Delay(Sub()
                                                iApp.EnqueueTask(mCreateWorkbook, "Retry creating workbook", Nothing, Nothing, False, False)
                                            End Sub,
                                            mDelay)
                                  End If
                              End Try
                              DoEvents()
                          End Sub

        Dim mReconnect As SolbeLia.Library.Application.ApplicationBase.TaskDelegate
        mReconnect = Sub(t As System.Threading.CancellationToken)
                         Try
                             ' Brings this application's own process window to the foreground
                             ' before each connection attempt.
                             AppActivate(Process.GetCurrentProcess.Id)
                             Trace.WriteLine(String.Format("Reconnection attempt {0}", mReconnectionAttempts))
                             ' A false result is turned into ConnectionFailedException so both
                             ' kinds of failure share the retry logic below.
                             If mAdapter.TryConnect() Then
                                 Trace.WriteLine("Connection succeeded.")
                                 mAdapter.IsVisible=True
                                 ' Restored so workbook creation starts with all 15 attempts, not
                                 ' the ones left over from reconnecting.
                                 mReconnectionAttempts = mAttempts
                                 iApp.EnqueueTask(mCreateWorkbook, "Create new workbook", Nothing, Nothing, False, False)
                             Else
                                 Throw New ConnectionFailedException("Failed to connect to Excel.")
                             End If
                         Catch ex As ConnectionFailedException
                             mReconnectionAttempts -= 1
                             If mReconnectionAttempts = 0 Then
                                 iApp.EnqueueTask(mCompletion, "Complete connection", Nothing, Nothing, False, False)
                                 System.Windows.MessageBox.Show("Failed to connect to Excel.", "Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
                             Else
                                 Delay(Sub()
                                           iApp.EnqueueTask(mReconnect, "Retry connecting excel", Nothing, Nothing, False, False)
                                       End Sub,
                                           mDelay)
                             End If
                         End Try
                         DoEvents()
                     End Sub


        Dim mStart As SolbeLia.Library.Application.ApplicationBase.TaskDelegate
        mStart = Sub(t As CancellationToken)
                     Try
                         ' A ConnectionFailedException from startup goes straight to the reconnect
                         ' loop after one delay, without using up an attempt; other exceptions are
                         ' not caught.
                         mAdapter.StartUp(True, 1)
                         iApp.EnqueueTask(mCreateWorkbook, "Create new workbook", Nothing, Nothing, False, False)
                     Catch ex As ConnectionFailedException
                         Delay(Sub()
                                   iApp.EnqueueTask(mReconnect, "Retry connecting excel", Nothing, Nothing, False, False)
                               End Sub,
                               mDelay)
                     End Try
                     DoEvents()
                 End Sub
        ' Only the first task is queued here, and DoExecute returns at once; the later steps queue
        ' each other.
        iApp.EnqueueTask(mStart, "Try to start excel", Nothing, Nothing, False, False)

#End Region 'Try to connect

    End Sub

End Class
