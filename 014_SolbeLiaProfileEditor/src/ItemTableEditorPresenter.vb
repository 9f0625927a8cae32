Imports System.Collections.ObjectModel
Imports SolbeLia.ObveVik

''' <summary>
''' Editor for an item table. It also lists the table's item definitions and the union of their
''' variable names for display.
''' </summary>
Public Class ItemTableEditorPresenter
  Inherits TableEditorPresenter(Of ObveVik.ItemTableSection)

  Friend Sub New(section As ItemTableSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub

  ''' <summary>
  ''' Reloading runs on a worker task. The collection changes themselves are marshaled back to the
  ''' dispatcher.
  ''' </summary>
  Protected Overrides Sub RevertChanges()
    MyBase.RevertChanges()
    ' Update the table items
    Task.Run(New Action(AddressOf UpdateTable))
  End Sub

  ''' <summary>
  ''' The Clear and each Add are queued with BeginInvoke in order, so the clear lands before the
  ''' new items. The collection is only ever changed on the dispatcher thread. The variable names
  ''' are gathered again from none, so names of definitions removed since the last reload go.
  ''' </summary>
  Private Sub UpdateTable()
    ' Remove the table items from the collection
    Dispatcher.BeginInvoke(Sub() _tableItems.Clear())
    _variableNames = {}

    ' Add back the table items
    For Each item As TableItemDefinitionSection In SectionPresenter.Section.FindChildren(Of TableItemDefinitionSection)(Nothing)
      ' Definitions without a classification are skipped because
      ' ItemDefinitionPresenter.Classification reads its display name.
      If item.Classification IsNot Nothing Then
        Dim presenter = New ItemDefinitionPresenter(ServiceContainer, item)
        If _variableNames Is Nothing Then
          _variableNames = presenter.VariableNames
        Else
          ' Union drops duplicates, so a variable used by several definitions is listed once.
          _variableNames = _variableNames.Union(presenter.VariableNames)
        End If
        Dispatcher.BeginInvoke(Sub() _tableItems.Add(presenter))
      End If
    Next
    ' Signals listeners that reloading has finished queuing the table items.
    Dispatcher.Invoke(Sub() RaiseEvent LoadCompleted(Me, EventArgs.Empty))
  End Sub

  ''' <summary>
  ''' Starts as an empty sequence rather than Nothing, so readers can enumerate it before any
  ''' reload.
  ''' </summary>
  Private _variableNames As IEnumerable(Of String) = {}
  Public ReadOnly Property VariableNames As IEnumerable(Of String)
    Get
      Return _variableNames
    End Get
  End Property

  Private _tableItems As New ObservableCollection(Of ItemDefinitionPresenter)
  Public ReadOnly Property TableItemDefinitions As IEnumerable(Of ItemDefinitionPresenter)
    Get
      Return _tableItems
    End Get
  End Property

  Public Event LoadCompleted As EventHandler

  ''' <summary>
  ''' Hides the variable value source. The update-table activity is shown only while the section
  ''' already has one.
  ''' </summary>
  Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
    If editor.Property.PropertyInfo.Name = NameOf(ObveVik.ItemTableSection.VariableValueSource) Then
      Return False
    ElseIf editor.Property.PropertyInfo.Name = NameOf(ObveVik.ItemTableSection.UpdateTableActivity) Then
      If SectionPresenter.Section.UpdateTableActivity Is Nothing Then
        Return False
      Else
        Return True
      End If
    Else
      Return MyBase.IncludeEditor(editor)
    End If
  End Function
End Class
