' Edits an HTTP connection section and checks on a worker thread whether its authentication
' settings produce headers. A test starts from TestConnectionCommand or one second after the last
' BaseUrl change, and both paths go through BeginTestConnection. Each test takes a new generation
' number, and results reach the UI thread through the dispatcher. Results from a test that a newer
' one has replaced are dropped, so only the latest test sets ConnectionIsValid, ConnectionError
' and ConnectionTestStatus. The command watches ConnectionTestStatus to disable itself while a
' test runs.
Imports System.ComponentModel
Imports System.Reactive
Imports System.Reactive.Linq
Imports System.Reactive.Concurrency
Imports System.Reactive.Disposables

Imports SolbeLia.ObveVik

Public Class HttpConnectionEditorPresenter
Inherits GenericEditorPresenter(Of HttpConnectionSectionPresenter)

Private ReadOnly ConnectionStringThrottle As TimeSpan = New TimeSpan(0, 0, 1)
Private _testConnectionCommand As TestHttpConnectionCommand = New TestHttpConnectionCommand(Me)
Private _connectionIsValid As Boolean
Private _connectionError As String
Private _testStatus As ConnectionTestStatus = ConnectionTestStatus.NotTested
Private _updateTableSubscription As IDisposable

Friend Sub New(section As HttpConnectionSectionPresenter, editorClosed As EditorClosedDelegate)
 MyBase.New(section, editorClosed)
End Sub

Public ReadOnly Property TestConnectionCommand As TestHttpConnectionCommand
 Get
Return _testConnectionCommand
 End Get
End Property

''' <summary>
''' These setters raise PropertyChanged only when the value differs, so reporting the same result
''' twice causes no extra notifications.
''' </summary>
Public Property ConnectionIsValid As Boolean
 Get
Return _connectionIsValid
 End Get
 Private Set(value As Boolean)
If _connectionIsValid <> value Then
  _connectionIsValid = value
  OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ConnectionIsValid)))
End If
 End Set
End Property

Public Property ConnectionError As String
 Get
Return _connectionError
 End Get
 Private Set(value As String)
If _connectionError <> value Then
  _connectionError = value
  OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ConnectionError)))
End If
 End Set
End Property

Public Property ConnectionTestStatus As ConnectionTestStatus
 Get
Return _testStatus
 End Get
 Private Set(value As ConnectionTestStatus)
If _testStatus <> value Then
  _testStatus = value
  OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ConnectionTestStatus)))
End If
 End Set
End Property

Protected Overrides Sub RevertChanges()
 MyBase.RevertChanges()
End Sub

Protected Overrides Sub CommitChanges()
 MyBase.CommitChanges()
End Sub

Protected Overrides Sub AttachThrottledEvents()
 MyBase.AttachThrottledEvents()
 Dim updateTable As IObservable(Of EventPattern(Of PropertyChangedEventArgs)) = Observable.
	FromEventPattern(Of PropertyChangedEventArgs)(Me, NameOf(PropertyChanged)).
	Where(Function(e) {"BaseUrl"}.Contains(e.EventArgs.PropertyName)).
	Select(Function(e) e)
 ' Throttle waits until BaseUrl has been quiet for one second, so three keystrokes within that
 ' second start one test, not three; ObserveOnDispatcher makes the call on the UI thread.
 _updateTableSubscription = updateTable.Throttle(TimeSpan.FromSeconds(1)).
ObserveOnDispatcher().
Subscribe(Sub() BeginTestConnection())
End Sub

Protected Overrides Sub Dispose(disposing As Boolean)
 MyBase.Dispose(disposing)
 _updateTableSubscription.Dispose()
End Sub

Private _testGeneration As Integer
Friend Async Sub BeginTestConnection()
 _testGeneration += 1
 Dim generation As Integer = _testGeneration
 ConnectionTestStatus = ConnectionTestStatus.TestingConnection
 ConnectionIsValid = False
 ConnectionError = String.Empty
 Dim updater = Sub(status As Boolean, message As String)
			  ' A newer test has started; its result replaces this one.
			  If generation <> _testGeneration Then Return
			  ConnectionIsValid = status
			  ConnectionError = message
			End Sub
 Await Task.Run(
 Sub()
   Try
	 ' Without authentication nothing is fetched and the connection counts as valid with an empty
	 ' message; otherwise a null or empty header dictionary counts as a failed login.
	 If SectionPresenter.Section.AuthenticationType <> ObveVik.AuthenticationType.None Then
	   Dispatcher.Invoke(updater, False, "Getting headers...")
	   Dim headers As Dictionary(Of String, String) = SectionPresenter.Section.GetAuthHeaders()
	   If headers Is Nothing OrElse headers.Count = 0 Then
		 Dispatcher.Invoke(updater, False, "Authentication failed")
	   Else
		 Dispatcher.Invoke(updater, True, "Login succeeded.")
	   End If
	 Else
	   Dispatcher.Invoke(updater, True, String.Empty)
	 End If
   Catch exception As Exception
	 ' The full exception text becomes ConnectionError.
	 Dispatcher.Invoke(updater, False, exception.ToString())
   End Try
 End Sub)
 ' Example: test 1 (generation 1) is still running when an edit starts test 2 (generation 2); when
 ' test 1 ends this returns, so the status stays TestingConnection until test 2 completes.
 If generation <> _testGeneration Then Return
 ConnectionTestStatus = ConnectionTestStatus.TestCompleted
End Sub

End Class
