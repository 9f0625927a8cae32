' Edits a database connection section and tests whether its connection opens. Changes to the
' connection string start a test after a one-second pause, and TestConnectionCommand starts one on
' demand. Both go through BeginTestConnection, which opens and closes a connection off the UI
' thread and publishes validity, error text and status. A generation counter lets only the latest
' test's result show. TestConnectionCommand watches the presenter's property changes and enables
' itself only when a type and a string are set and no test is running.
Imports System.ComponentModel
Imports System.Data
Imports System.Reactive.Linq
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

Public Class DatabaseConnectionEditorPresenter
  Inherits GenericEditorPresenter(Of DatabaseConnectionSectionPresenter)
  Private ReadOnly ConnectionStringThrottle As New TimeSpan(0, 0, 1)

  Friend Sub New(ByVal section As DatabaseConnectionSectionPresenter,
                 ByVal editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
    _databaseConnectionHelpCommand = New ShowHelpTopicCommand(ServiceContainer, Function() section.Section.GetHelpTopic("DatabaseConnection"))
    _connectionStatusHelpCommand = New ShowHelpTopicCommand(ServiceContainer, Function() section.Section.GetHelpTopic("ConnectionStatus"))
  End Sub

  Private _databaseConnectionHelpCommand As ShowHelpTopicCommand
  Public ReadOnly Property DatabaseConnectionHelpCommand As ShowHelpTopicCommand
    Get
      Return _databaseConnectionHelpCommand
    End Get
  End Property

  Private _connectionStatusHelpCommand As ShowHelpTopicCommand
  Public ReadOnly Property ConnectionStatusHelpCommand As ShowHelpTopicCommand
    Get
      Return _connectionStatusHelpCommand
    End Get
  End Property

  ''' <summary>
  ''' VB runs this initializer right after MyBase.New inside the constructor, so the base
  ''' constructor has finished when the command subscribes to events and reads the presenter's
  ''' state.
  ''' </summary>
  Private _testConnectionCommand As New TestConnectionCommand(Me)
  Public ReadOnly Property TestConnectionCommand As TestConnectionCommand
    Get
      Return _testConnectionCommand
    End Get
  End Property

  Private _connectionIsValid As Boolean
  Public Property ConnectionIsValid As Boolean
    Get
      Return _connectionIsValid
    End Get
    Private Set(ByVal value As Boolean)
      If _connectionIsValid <> value Then
        _connectionIsValid = value
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ConnectionIsValid)))
      End If
    End Set
  End Property

  Private _connectionError As String
  Public Property ConnectionError As String
    Get
      Return _connectionError
    End Get
    Private Set(ByVal value As String)
      ' There is no equality check, so every assignment raises PropertyChanged, even for the same
      ' text.
      _connectionError = value
      OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ConnectionError)))
    End Set
  End Property

  Private _testStatus As ConnectionTestStatus = ConnectionTestStatus.NotTested
  Public Property ConnectionTestStatus As ConnectionTestStatus
    Get
      Return _testStatus
    End Get
    Private Set(ByVal value As ConnectionTestStatus)
      If _testStatus <> value Then
        _testStatus = value
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ConnectionTestStatus)))
      End If
    End Set
  End Property

  Protected Overrides Function IncludeEditor(ByVal editor As ProfileSectionPropertyEditorPresenter) As Boolean
    ' The connection string editor is left out of the editors the base class would include; every
    ' other editor follows the base rule.
    If editor.Property.PropertyInfo.Name = "ConnectionString" Then
      Return False
    Else
      Return MyBase.IncludeEditor(editor)
    End If
  End Function

  Private _updateTableSubscription As IDisposable
  Protected Overrides Sub AttachThrottledEvents()
    MyBase.AttachThrottledEvents()

    ' Only ConnectionString notifications pass the filter. Throttle waits for one second with no
    ' further change, so edits at 0.0, 0.4 and 0.9 seconds produce a single test near 1.9 seconds;
    ' ObserveOnDispatcher then starts it on the dispatcher thread.
    Dim throttledEvents = From e In Observable.FromEventPattern(Of PropertyChangedEventArgs)(Me, NameOf(PropertyChanged))
                          Where {"ConnectionString"}.Contains(e.EventArgs.PropertyName)
                          Select e

    _updateTableSubscription = throttledEvents.
                                Throttle(TimeSpan.FromSeconds(1)).
                                ObserveOnDispatcher().
                                Subscribe(Sub() BeginTestConnection())
  End Sub

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    MyBase.Dispose(disposing)
    _updateTableSubscription.Dispose()
  End Sub

  Private _testGeneration As Integer
  Friend Async Sub BeginTestConnection()
    ' The counter is copied into a local, for example 3; if another call raises it to 4 before
    ' this Await returns, this result is dropped.
    _testGeneration += 1
    Dim generation As Integer = _testGeneration
    ' TestingConnection disables TestConnectionCommand until the status changes again.
    ConnectionTestStatus = ConnectionTestStatus.TestingConnection
    ConnectionIsValid = False
    ConnectionError = String.Empty
    Dim isValid As Boolean = False
    Dim errorMessage As String = String.Empty
    ' Opening runs on the thread pool; results pass through the captured locals and reach the
    ' properties only after the Await resumes on the calling context.
    Await System.Threading.Tasks.Task.Run(Sub()
                     Try
                       Using connection As IDbConnection = SectionPresenter.Section.OpenConnection
                         connection.Close()
                       End Using
                       isValid = True
                     Catch ex As Exception
                       ' Any failure to open or close counts as invalid, keeping only the
                       ' exception message.
                       errorMessage = ex.Message
                     End Try
                   End Sub)
    ' A newer test has started; its result replaces this one.
    If generation <> _testGeneration Then Return
    ConnectionIsValid = isValid
    ConnectionError = errorMessage
    ConnectionTestStatus = ConnectionTestStatus.TestCompleted
  End Sub
End Class

Public Class TestConnectionCommand
  Inherits CommandPresenterBase

  Private _editor As DatabaseConnectionEditorPresenter

  Friend Sub New(ByVal editor As DatabaseConnectionEditorPresenter)
    MyBase.New(editor.ServiceContainer, "Modes.ProfileEditorMode.ProfileSections.ByType.DatabaseConnectionSection.TestConnectionCommand")
    _editor = editor
    AddHandler _editor.PropertyChanged, AddressOf EditorPropertyChanged
    UpdateState()
  End Sub

  Public ReadOnly Property Editor As DatabaseConnectionEditorPresenter
    Get
      Return _editor
    End Get
  End Property

  Protected Overrides Sub DoExecute(parameter As Object)
    MyBase.DoExecute(parameter)
    Editor.BeginTestConnection()
  End Sub

  ''' <summary>
  ''' The command is disabled while a test runs, when the connection type value is Nothing, or when
  ''' the connection string is empty or Nothing.
  ''' </summary>
  Private Sub UpdateState()
    If _editor.ConnectionTestStatus = ConnectionTestStatus.TestingConnection Then
      CanExecute = False
    ElseIf _editor.TypedEditor(Of Type)("ConnectionType").TypedValue Is Nothing Then
      CanExecute = False
    ElseIf String.IsNullOrEmpty(_editor("ConnectionString").Value) Then
      CanExecute = False
    Else
      CanExecute = True
    End If
  End Sub

  Private Sub EditorPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
    Select Case e.PropertyName
      ' Only the properties read by UpdateState trigger a recheck.
      Case "ConnectionType",
           "ConnectionString",
           NameOf(DatabaseConnectionEditorPresenter.ConnectionTestStatus)
        UpdateState()
    End Select
  End Sub

End Class
