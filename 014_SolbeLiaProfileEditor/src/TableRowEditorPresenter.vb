' Edits one table row through the same presenter pattern as a grid. The editor builds one column
' presenter per column of its row section and a row list that always holds exactly one presenter,
' which wraps that row section. The row presenter holds no cached values: reads and writes go
' straight to the row section's Value keyed by column reference. RevertChanges rebuilds both lists
' and recreates the expression service from the root section.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

''' <summary>
''' Only carries the column definition for binding; it holds no edited state.
''' </summary>
Public Class TableRowColumnPresenter
  Private _parent As TableRowEditorPresenter
  Private _column As DataColumnSection

  Public Sub New(parent As TableRowEditorPresenter, column As DataColumnSection)
    _parent = parent
    _column = column
  End Sub

  Public ReadOnly Property Column As DataColumnSection
    Get
      Return _column
    End Get
  End Property
End Class

''' <summary>
''' Gives the row's cells to bindings without copying, so every change takes effect on the model
''' immediately.
''' </summary>
Public Class TableRowPresenter

  Private _parent As TableRowEditorPresenter
  Private _row As TableRowSection

  Public Sub New(parent As TableRowEditorPresenter, row As TableRowSection)
    _parent = parent
    _row = row
  End Sub

  ''' <summary>
  ''' Default indexed property: row("x") reads and writes _row.Value("x") directly.
  ''' </summary>
  Default Public Property Value(columnRef As String) As String
    Get
      Return _row.Value(columnRef)
    End Get
    Set(value As String)
      _row.Value(columnRef) = value
    End Set
  End Property

End Class

Public Class TableRowEditorPresenter
  Inherits GenericEditorPresenter(Of ProfileSectionPresenter(Of TableRowSection))

  Private _showDataHelpCommand As ShowHelpTopicCommand

  Friend Sub New(section As ProfileSectionPresenter(Of TableRowSection), editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
    ' Uses the Data help topic name of the list section, looked up from this row section when the
    ' command runs.
    _showDataHelpCommand = New ShowHelpTopicCommand(ServiceContainer, Function() section.Section.GetHelpTopic(NameOf(RegularListSection.Data)))
  End Sub

  Public ReadOnly Property ShowDataHelpCommand As ShowHelpTopicCommand
    Get
      Return _showDataHelpCommand
    End Get
  End Property

  Private WithEvents _rowPresenters As ObservableCollection(Of TableRowPresenter)
  Public ReadOnly Property RowPresenters As ObservableCollection(Of TableRowPresenter)
    Get
      If _rowPresenters Is Nothing Then
        _rowPresenters = New ObservableCollection(Of TableRowPresenter)
      End If
      Return _rowPresenters
    End Get
  End Property

  Private _columnPresenters As ObservableCollection(Of TableRowColumnPresenter)
  Public ReadOnly Property ColumnPresenters As ObservableCollection(Of TableRowColumnPresenter)
    Get
      If _columnPresenters Is Nothing Then
        _columnPresenters = New ObservableCollection(Of TableRowColumnPresenter)
      End If
      Return _columnPresenters
    End Get
  End Property

  ''' <summary>
  ''' Clears and refills the same collection instance, one presenter per column of the row section,
  ''' in that order.
  ''' </summary>
  Private Sub CreateColumns()
    If _columnPresenters Is Nothing Then
      _columnPresenters = New ObservableCollection(Of TableRowColumnPresenter)
    End If
    _columnPresenters.Clear()
    For Each dataColumnSectionBase As DataColumnSection In SectionPresenter.Section.Columns
      _columnPresenters.Add(New TableRowColumnPresenter(Me, dataColumnSectionBase))
    Next
  End Sub

  ''' <summary>
  ''' Always leaves exactly one row presenter, which wraps the edited row section itself.
  ''' </summary>
  Private Sub CreateRows()
    If _rowPresenters Is Nothing Then
      _rowPresenters = New ObservableCollection(Of TableRowPresenter)
    End If
    _rowPresenters.Clear()
    Dim rowPresenter As New TableRowPresenter(Me, SectionPresenter.Section)
    _rowPresenters.Add(rowPresenter)
  End Sub

  ''' <summary>
  ''' Gives 0 for the single row presenter and -1 for any other.
  ''' </summary>
  Public Function IndexOf(row As TableRowPresenter) As Integer
    If RowPresenters.Contains(row) = False Then
      Return -1
    End If
    Return RowPresenters.IndexOf(row)
  End Function

  ''' <summary>
  ''' Calls the base revert first, then rebuilds columns and the single row and replaces the
  ''' expression service.
  ''' </summary>
  Protected Overrides Sub RevertChanges()
    MyBase.RevertChanges()
    OnPropertyChanged(New PropertyChangedEventArgs(NameOf(DataTable)))
    CreateColumns()
    CreateRows()
    _expressionService = SectionPresenter.RootSectionPresenter.Section.CreateProfileExpressionService
    OnPropertyChanged(NameOf(ExpressionService))
  End Sub

  ''' <summary>
  ''' Copies the root section's variables into a new list on each call.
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

  Protected Overrides Sub CommitChanges()
    MyBase.CommitChanges()
  End Sub

  Private Sub TableEventHandler(sender As Object, e As DataRowChangeEventArgs)
    UserMadeChanges()
  End Sub

End Class
