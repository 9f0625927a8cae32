' Provides the editing model for a list section shown as a grid: columns come from the section's
' column definitions and rows from the section presenter's row children. RevertChanges rebuilds
' both collections from the model, and the add, reorder and delete operations change the model
' first and then update the presenter collections. Each nested column presenter keeps an edited
' copy of its column name. A throttled Rx subscription writes that name back to the model one
' second after the last change and then commits the whole editor. ColumnChanged fires immediately
' on every name change, so listeners do not have to wait for that commit.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Reactive
Imports System.Reactive.Linq
Imports System.Windows.Threading
Imports SolbeLia.ObveVik
Imports SolbeLia.Library
Imports SolbeLia.ProfileEditor.Settings

Public Class RegularListEditorPresenter
  Inherits ListEditorPresenter(Of RegularListSection)

  ''' <summary>
  ''' Raised through NotifyColumnChanged each time a column presenter's Name actually changes,
  ''' before the throttled commit runs.
  ''' </summary>
  Public Event ColumnChanged(sender As RegularListEditorPresenter, c As RegularListColumnPresenter)

  Private _showColumnHelpCommand As ShowHelpTopicCommand
  Private _showDataHelpCommand As ShowHelpTopicCommand

  Friend Sub New(section As RegularListSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
    ' The topic lambdas are evaluated when a command runs, so they read section.Section at that
    ' moment rather than at construction.
    _showColumnHelpCommand = New ShowHelpTopicCommand(ServiceContainer, Function() section.Section.GetHelpTopic(NameOf(RegularListSection.Columns)))
    _showDataHelpCommand = New ShowHelpTopicCommand(ServiceContainer, Function() section.Section.GetHelpTopic(NameOf(RegularListSection.Data)))
  End Sub

  Public ReadOnly Property ShowColumnHelpCommand As ShowHelpTopicCommand
    Get
      Return _showColumnHelpCommand
    End Get
  End Property

  Public ReadOnly Property ShowDataHelpCommand As ShowHelpTopicCommand
    Get
      Return _showDataHelpCommand
    End Get
  End Property

  ''' <summary>
  ''' Created lazily on first use. UpdateRows clears this same instance instead of replacing it, so
  ''' anything bound to RowPresenters keeps a valid collection.
  ''' </summary>
  Private WithEvents _rowPresenters As RegularListRowPresenterCollection
  Public ReadOnly Property RowPresenters As RegularListRowPresenterCollection
    Get
      If _rowPresenters Is Nothing Then
        _rowPresenters = New RegularListRowPresenterCollection
      End If
      Return _rowPresenters
    End Get
  End Property

  Private _columnPresenters As ObservableCollection(Of RegularListColumnPresenter)
  Public ReadOnly Property ColumnPresenters As ObservableCollection(Of RegularListColumnPresenter)
    Get
      If _columnPresenters Is Nothing Then
        _columnPresenters = New ObservableCollection(Of RegularListColumnPresenter)
      End If
      Return _columnPresenters
    End Get
  End Property

  ''' <summary>
  ''' Old column presenters are disposed before the list is cleared, which ends their throttled
  ''' subscriptions so a pending name commit cannot run for a discarded presenter.
  ''' </summary>
  Private Sub UpdateColumns()
    If _columnPresenters Is Nothing Then
      _columnPresenters = New ObservableCollection(Of RegularListColumnPresenter)
    End If
    For Each oldPresenter As RegularListColumnPresenter In _columnPresenters
      oldPresenter.Dispose()
    Next
    _columnPresenters.Clear()
    For Each dataColumnSectionBase As DataColumnSection In SectionPresenter.Section.Columns
      _columnPresenters.Add(New RegularListColumnPresenter(Me, dataColumnSectionBase))
    Next
  End Sub

  ''' <summary>
  ''' Rows follow the order of the section presenter's children, and non-row children are skipped;
  ''' for example, children [row A, other, row B] give the two presenters A and B.
  ''' </summary>
  Private Sub UpdateRows()
    If _rowPresenters Is Nothing Then
      _rowPresenters = New RegularListRowPresenterCollection
    End If
    _rowPresenters.Clear()
    Dim rows As IEnumerable(Of TableRowSectionPresenter) = SectionPresenter.Children _
      .Where(Function(r) TypeOf r Is TableRowSectionPresenter) _
      .Select(Function(r) DirectCast(r, TableRowSectionPresenter))
    For Each tableRowSectionPresenter As TableRowSectionPresenter In rows
      Dim rowPresenter As New RegularListRowPresenter(Me, tableRowSectionPresenter)
      _rowPresenters.Add(rowPresenter)
    Next
  End Sub

  ''' <summary>
  ''' Returns -1 for a presenter that is not in the list, otherwise its position.
  ''' </summary>
  Public Function IndexOf(row As RegularListRowPresenter) As Integer
    If RowPresenters.Contains(row) = False Then
      Return -1
    End If
    Return RowPresenters.IndexOf(row)
  End Function

  Protected Overrides Sub RevertChanges()
    MyBase.RevertChanges()
    OnPropertyChanged(New PropertyChangedEventArgs(NameOf(DataTable)))
    UpdateColumns()
    UpdateRows()
    ' A new expression service is built from the root section on every revert, and bindings are
    ' notified.
    _expressionService = SectionPresenter.RootSectionPresenter.Section.CreateProfileExpressionService
    OnPropertyChanged(NameOf(ExpressionService))
  End Sub

  ''' <summary>
  ''' Null arguments or dropping a row on itself do nothing. Otherwise the model row moves after the
  ''' target and the whole row list is rebuilt instead of moving one presenter.
  ''' </summary>
  Public Sub ReorderRows(source As RegularListRowPresenter, target As RegularListRowPresenter)
    If source Is Nothing Or target Is Nothing Then
      Return
    End If
    If source Is target Then
      Return
    End If
    source.Row.MoveAfter(target.Row)
    UpdateRows()
  End Sub

  Public Sub NotifyColumnChanged(column As RegularListColumnPresenter)
    RaiseEvent ColumnChanged(Me, column)
  End Sub

  ''' <summary>
  ''' Needs at least one column. The new row is created in three layers (model section, section
  ''' presenter child, list presenter) and appended at the end, with every column cell set to an
  ''' empty string keyed by column id.
  ''' </summary>
  Public Sub AddNewRow()
    If ColumnPresenters.Count = 0 Then
      Return
    End If
    Dim row As TableRowSection = SectionPresenter.Section.AddChild(Of TableRowSection)(Nothing, Nothing, Nothing)
    For Each presenter As RegularListColumnPresenter In ColumnPresenters
      row.Value(presenter.Column.Id) = ""
    Next
    Dim rowPresenters As New TableRowSectionPresenter(ServiceContainer, row)
    SectionPresenter.AddChild(rowPresenters)

    Dim rowPresenter As New RegularListRowPresenter(Me, rowPresenters)
    Me.RowPresenters.Add(rowPresenter)
  End Sub

  ''' <summary>
  ''' addRow is captured before the column is added. When the list is empty, this gives the new
  ''' column one row, and AddNewRow succeeds because a column now exists.
  ''' </summary>
  Public Sub AddNewColumn()
    Dim addRow As Boolean = RowPresenters.Count = 0
    ' Passed to AddChild as a function rather than an evaluated value.
    Dim getTargetFeature = Function() SectionPresenter.ProfileEditorModePresenter.Mode.GetDefaultTargetFeature(SectionPresenter.Section)
    Dim columnSectionBase As DataColumnSection = SectionPresenter.Section.AddChild(Of DataColumnSection)(getTargetFeature, Nothing, Nothing)
    Dim rowPresenter As New RegularListColumnPresenter(Me, columnSectionBase)
    _columnPresenters.Add(rowPresenter)
    If addRow Then
      AddNewRow()
    End If
  End Sub

  ''' <summary>
  ''' Only presenters already in the list are removed; unknown ones are ignored.
  ''' </summary>
  Public Sub Remove(row As RegularListRowPresenter)
    If RowPresenters.Contains(row) Then
      RowPresenters.Remove(row)
    End If
  End Sub

  ''' <summary>
  ''' Returns a new list filled from the root section's variables, so callers cannot change the
  ''' underlying variable collection through it.
  ''' </summary>
  Public Function GetVariables() As IEnumerable(Of VariableSection)
    Dim result As New List(Of VariableSection)
    For Each variableSection As VariableSection In SectionPresenter.Section.RootSection.Variables.AllVariables
      result.Add(variableSection)
    Next
    Return result
  End Function

  Private _expressionService As IExpressionService
  Public ReadOnly Property ExpressionService As IExpressionService
    Get
      Return _expressionService
    End Get
  End Property

  ''' <summary>
  ''' Always executable; the Executed event is handled by _addColumnCommand_Executed below.
  ''' </summary>
  Private WithEvents _addColumnCommand As New Global.SolbeLia.Library.SimpleCommand(ServiceContainer, Nothing) With {.CanExecute = True}
  Public ReadOnly Property AddColumnCommand As Global.SolbeLia.Library.SimpleCommand
    Get
      Return _addColumnCommand
    End Get
  End Property

  Private WithEvents _addRowCommand As New Global.SolbeLia.Library.SimpleCommand(ServiceContainer, Nothing) With {.CanExecute = True}
  Public ReadOnly Property AddRowCommand As Global.SolbeLia.Library.SimpleCommand
    Get
      Return _addRowCommand
    End Get
  End Property

  Protected Overrides Sub CommitChanges()
    MyBase.CommitChanges()
  End Sub

  Private Sub TableEventHandler(sender As Object, e As System.Data.DataRowChangeEventArgs)
    UserMadeChanges()
  End Sub

  Private Sub _addColumnCommand_Executed(sender As Object, e As EventArgs) Handles _addColumnCommand.Executed
    AddNewColumn()
  End Sub

  Private Sub _addRowCommand_Executed(sender As Object, e As EventArgs) Handles _addRowCommand.Executed
    AddNewRow()
  End Sub

  ''' <summary>
  ''' Wraps one column definition and holds an uncommitted copy of its name, which reaches the model
  ''' only through CommitChanges.
  ''' </summary>
  Public Class RegularListColumnPresenter
    Inherits EditorDetailsPresenter(Of RegularListEditorPresenter)

    Private _column As DataColumnSection
    Friend Sub New(parent As RegularListEditorPresenter, column As DataColumnSection)
      MyBase.New(parent)
      _column = column
      _deleteColumnCommand = New Global.SolbeLia.Library.SimpleCommand(ServiceContainer, Nothing) With {.CanExecute = True}
      ' RevertChanges runs before the subscription is attached, so loading the initial name does
      ' not trigger a commit.
      RevertChanges()
      AttachThrottledEvents()
    End Sub

    Private WithEvents _deleteColumnCommand As Global.SolbeLia.Library.SimpleCommand
    Public ReadOnly Property DeleteColumnCommand As Global.SolbeLia.Library.SimpleCommand
      Get
        Return _deleteColumnCommand
      End Get
    End Property

    ''' <summary>
    ''' Deletes the column from the model, drops this presenter from the parent's list, then
    ''' disposes it so its throttled subscription ends.
    ''' </summary>
    Private Sub _deleteColumnCommand_Executed(sender As Object, e As EventArgs) Handles _deleteColumnCommand.Executed
      Column.Remove()
      Parent._columnPresenters.Remove(Me)
      Dispose()
    End Sub

    Public ReadOnly Property Column As DataColumnSection
      Get
        Return _column
      End Get
    End Property

    Private _name As String
    Public Property Name As String
      Get
        Return _name
      End Get
      Set(value As String)
        ' The equality check stops repeated notifications and commits when the same name is
        ' assigned again.
        If _name = value Then
          Return
        End If
        _name = value
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Name)))
        Parent.NotifyColumnChanged(Me)
      End Set
    End Property

    ''' <summary>
    ''' Copies the edited name into the column section, then commits the parent editor as well as
    ''' this presenter.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
      _column.Name = Name
      Parent.CommitChanges()
      MyBase.CommitChanges()
    End Sub

    ''' <summary>
    ''' Reloads the name from the column section and raises PropertyChanged for Name without calling
    ''' the parent's NotifyColumnChanged.
    ''' </summary>
    Friend Overrides Sub RevertChanges()
      MyBase.RevertChanges()
      _name = _column.Name
      OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Name)))
    End Sub

    Private updateTableSubscription As IDisposable
    ''' <summary>
    ''' Only Name changes are observed. With Rx Throttle, setting Name to "A" and then to "Ab"
    ''' within a second produces one commit, one second after "Ab", and that commit runs on the
    ''' dispatcher of the subscribing thread.
    ''' </summary>
    Protected Sub AttachThrottledEvents()
      Dim eventsObservable = Observable.FromEventPattern(Of PropertyChangedEventArgs)(Me, "PropertyChanged")
      Dim throttledEvents As IObservable(Of EventPattern(Of PropertyChangedEventArgs)) = eventsObservable _
        .Where(Function(e) New String() {NameOf(Name)}.Contains(e.EventArgs.PropertyName)) _
        .Select(Function(e) e)

      updateTableSubscription = throttledEvents _
      .Throttle(TimeSpan.FromSeconds(1)) _
      .ObserveOnDispatcher _
      .Subscribe(Sub(c) CommitChanges())
    End Sub

    ''' <summary>
    ''' Disposing the subscription also cancels any commit still waiting on the throttle.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
      MyBase.Dispose(disposing)
      updateTableSubscription.Dispose()
    End Sub
  End Class
End Class
