' Edits a JSON-over-HTTP list section whose Path is edited through its own property instead of the
' generic editor list. Running the update command or pausing for one second after a Path change
' commits pending changes and rereads the table. ReadTable runs the section's table
' synchronization on a worker thread. It signals progress through IsReadingTable and reports the
' outcome through ErrorMessage and IsValid.
Imports Console = System.Diagnostics.Debug
Imports System.ComponentModel
Imports System.Threading
Imports System.Reactive
Imports System.Reactive.Linq
Imports System.Reactive.Concurrency
Imports System.Reactive.Disposables

Imports SolbeLia.ObveVik

Public Class JsonHttpListEditorPresenter
Inherits ListEditorPresenter(Of ObveVik.JsonHttpListSection)

Private _relativePathHelpCommand As ShowHelpTopicCommand
Private WithEvents _updateTableCommand As UpdateJsonTableCommand
Private _updateTableSubscription As IDisposable

Friend Sub New(section As JsonHttpListSectionPresenter, editorClosed As EditorClosedDelegate)
 MyBase.New(section, editorClosed)
 _updateTableCommand = New UpdateJsonTableCommand(Me)
 _relativePathHelpCommand = New ShowHelpTopicCommand(ServiceContainer, Function() section.Section.GetHelpTopic("Query"))
End Sub

Public ReadOnly Property RelativePathHelpCommand As ShowHelpTopicCommand
 Get
Return _relativePathHelpCommand
 End Get
End Property

Public ReadOnly Property UpdateTableCommand As UpdateJsonTableCommand
 Get
Return _updateTableCommand
 End Get
End Property

Public Property Path As String
 Get
Return Item(NameOf(JsonHttpListSection.Path)).Value
 End Get
 Set(value As String)
Item(NameOf(JsonHttpListSection.Path)).Expression = value
 End Set
End Property

''' <summary>
''' Path is left out because the editor exposes it through the Path property.
''' </summary>
Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
 ' Don't include the Path property
 If editor.Property.PropertyInfo.Name = NameOf(JsonHttpListSection.Path) Then
Return False
 End If
 Return MyBase.IncludeEditor(editor)
End Function

Private Sub _updateTableCommand_Executed(sender As Object, e As EventArgs) Handles _updateTableCommand.Executed
 CommitChanges()
 ReadTable()
End Sub

Protected Overrides Sub AttachThrottledEvents()
 MyBase.AttachThrottledEvents()
 Dim updateTable As IObservable(Of EventPattern(Of PropertyChangedEventArgs)) = Observable.
	FromEventPattern(Of PropertyChangedEventArgs)(Me, NameOf(PropertyChanged)).
	Where(Function(e) {NameOf(JsonHttpListSection.Path)}.Contains(e.EventArgs.PropertyName)).
	Select(Function(e) e)
 ' Commits first so the synchronization uses the Path just typed; the one-second throttle keeps
 ' each keystroke from starting its own read.
 _updateTableSubscription = updateTable.Throttle(TimeSpan.FromSeconds(1)).
ObserveOnDispatcher().
Subscribe(Sub()
			CommitChanges()
			ReadTable()
		  End Sub)
End Sub

Protected Overrides Sub Dispose(disposing As Boolean)
 MyBase.Dispose(disposing)
 _updateTableSubscription.Dispose()
End Sub

''' <summary>
''' As an Async Sub, callers don't wait for it; IsReadingTable stays True from the first line until
''' the Finally block runs.
''' </summary>
Protected Overrides Async Sub ReadTable()
 Try
IsReadingTable = True
ErrorMessage = String.Empty
IsValid = False
MyBase.ReadTable()
' The token source is disposed once the awaited synchronization has finished or failed.
Using source As CancellationTokenSource = New CancellationTokenSource()
  Await Task.Run(Sub()
				   Try
					 SectionPresenter.Section.SynchronizeTable(source.Token, Nothing)
				   Catch exception As Exception
					 ' Shows the message from the worker thread through the dispatcher, then the
					 ' rethrow makes the awaited task fail.
					 Dispatcher.Invoke(Sub()
										 ErrorMessage = exception.Message
									   End Sub)
					 Throw
				   End Try
				 End Sub)
End Using
' Runs on the UI thread after synchronizing ends. The task rethrows its failures, so
' this line and IsValid are skipped after a sync error.
MyBase.ReadTable()
IsValid = True
 Catch exception As Exception
' Catches the rethrown synchronization failure, setting the same message again, and also failures
' from either base ReadTable call.
ErrorMessage = exception.Message
 Finally
IsReadingTable = False
 End Try
End Sub

End Class
