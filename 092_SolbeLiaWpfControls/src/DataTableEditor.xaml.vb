' Edits a SolbeLia DataTable in one DataGrid that switches between two modes: a row grid bound to
' the table's DefaultView, and a column grid listing one ColumnProxy per column name. Setting
' SourceElement to a "DataTable" XML element parses it into DataTable, and each new DataTable
' rebuilds the row grid. Column edits stay in _columnNamesBeingEdited until EditRows or
' UpdateSourceXml calls UpdateColumns, which applies them to the table. UpdateSourceXml writes the
' table back in place of the source element.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input

Imports System.Windows.Controls
Imports SolbeLia.Data

Partial Public Class DataTableEditor

#Region " Members "

  ''' <summary>
  ''' Proxies shown by the column grid while columns are edited; Nothing whenever no column edit is
  ''' pending, which makes UpdateColumns do nothing.
  ''' </summary>
  Private _columnNamesBeingEdited As ColumnProxyCollection

#End Region

#Region " Dependency properties "

  Public Shared ReadOnly EditModeProperty As DependencyProperty = DependencyProperty.Register("EditMode",
                                                                                              GetType(Editing),
                                                                                              GetType(DataTableEditor),
                                                                                              New FrameworkPropertyMetadata(Editing.Rows))

  Public Shared ReadOnly DataTableProperty As DependencyProperty = DependencyProperty.Register("DataTable",
                                                                                               GetType(SolbeLia.Data.DataTable),
                                                                                               GetType(DataTableEditor),
                                                                                               New FrameworkPropertyMetadata(Nothing))

  Public Shared ReadOnly SourceElementProperty As DependencyProperty = DependencyProperty.Register("SourceElement",
                                                                                               GetType(XElement),
                                                                                               GetType(DataTableEditor),
                                                                                               New FrameworkPropertyMetadata(Nothing))

#End Region

#Region " Properties "

  Public ReadOnly Property EditMode As Editing
    Get
      Return CInt(GetValue(EditModeProperty))
    End Get
  End Property

  Public Property DataTable As Data.DataTable
    Get
      Return CType(GetValue(DataTableProperty), Data.DataTable)
    End Get
    Set(value As Data.DataTable)
      SetValue(DataTableProperty, value)
    End Set
  End Property

  Public Property SourceElement() As XElement
    Get
      Return GetValue(SourceElementProperty)
    End Get
    Set(ByVal value As XElement)
      SetValue(SourceElementProperty, value)
    End Set
  End Property

#End Region

#Region " Methods "

  Protected Overrides Sub OnPropertyChanged(e As System.Windows.DependencyPropertyChangedEventArgs)

    MyBase.OnPropertyChanged(e)

    If e.Property Is SourceElementProperty Then
      Dim element As XElement
      element = TryCast(e.NewValue, XElement)

      ' Elements with any other local name are ignored and DataTable keeps its value; setting
      ' DataTableProperty here runs this method again for that property.
      If element IsNot Nothing AndAlso element.Name.LocalName.Equals("DataTable") Then
        Dim table = Data.DataTable.Parse(element)
        SetValue(DataTableProperty, table)
      End If
    End If

    If e.Property Is DataTableProperty AndAlso e.NewValue IsNot Nothing Then
      ' Pending column edits belong to the previous table and are not carried over.
      _columnNamesBeingEdited = Nothing
      ' EditRows returns early while the template's DataGrid does not exist yet.
      EditRows()
    End If

  End Sub

  Private Sub DataGrid_Sorting(sender As Object, e As DataGridSortingEventArgs)

    ' The header text is the column name, because EditRows sets it that way for every row column.
    Dim columnName = CStr(DirectCast(e.Column, DataGridTextColumn).Header)
    Dim orderBy As String = String.Empty

    If Not e.Column.SortDirection.HasValue Then
      e.Column.SortDirection = System.ComponentModel.ListSortDirection.Ascending
      orderBy = " ASC"
    Else
      ' Each click cycles through ascending, descending and unsorted, giving for example "[Price]
      ' ASC", "[Price] DESC", or an empty string that clears the sort.
      Select Case e.Column.SortDirection
        Case ListSortDirection.Ascending
          e.Column.SortDirection = ListSortDirection.Descending
          orderBy = " DESC"
        Case ListSortDirection.Descending
          e.Column.SortDirection = Nothing
          orderBy = String.Empty
          columnName = String.Empty
      End Select
    End If

    ' The view takes the text between the outer brackets as the name as it is, without escapes.
    DataTable.DefaultView.Sort = If(String.IsNullOrEmpty(columnName), String.Empty,
                                    "[" & columnName & "]") & orderBy
    ' Marking the event handled stops the grid's own sorting, so the DefaultView sort set above is
    ' the only one applied.
    e.Handled = True

  End Sub

  Private Sub DataGrid_LoadingRow(sender As Object, e As DataGridRowEventArgs)

    ' In column mode, rows get no context menu, so the insert and delete commands are offered only
    ' on data rows.
    If EditMode = Editing.Rows Then
      Dim toBeAssigned = DirectCast(Resources("RowContextMenu"), System.Windows.Controls.ContextMenu)
      e.Row.ContextMenu = toBeAssigned
    End If

  End Sub

  ''' <summary>
  ''' Builds fresh proxies whose original and current names are both the table's present column
  ''' names, one per column in table order.
  ''' </summary>
  Private Function GetCurrentColumnNames() As ColumnProxyCollection

    Dim columnsCollection = From dc As DataColumn In DataTable.Columns
                            Select New ColumnProxy(dc.ColumnName)

    Dim columnsCollectionArray = columnsCollection.ToArray()
    Return New ColumnProxyCollection(columnsCollectionArray)

  End Function

  Private Sub UpdateColumns()

    ' Nothing was edited since the last EditColumns, so the table stays as it is.
    If _columnNamesBeingEdited Is Nothing Then Return

    Dim currentList = GetCurrentColumnNames()

    ' Proxies compare by original name, so a renamed proxy still matches its current column. For
    ' example, with columns A and B, renaming A to C and adding a grid row D gives renamed {A→C},
    ' deleted {} and added {D}. Proxies from new grid rows have no original name and compare by
    ' their typed name.
    Dim renamedColumns = From cp As ColumnProxy In _columnNamesBeingEdited Where cp.IsRenamed Select cp
    Dim deletedColumns = currentList.Except(_columnNamesBeingEdited).Except(renamedColumns)
    Dim addedColumns = _columnNamesBeingEdited.Except(currentList).Except(renamedColumns)


    ' Deletions run first, so a name they free can be taken by a rename or an added column.
    For Each cp In deletedColumns
      DataTable.Columns.Remove(cp.ColumnName)
    Next

    ' Renames take two passes through temporary names, so swapping A and B never makes two columns
    ' share a name at the same moment.
    For Each cp In renamedColumns
      DataTable.Columns(cp.OriginalColumnName).ColumnName = cp.TemporaryColumnName
    Next

    For Each cp In renamedColumns
      DataTable.Columns(cp.TemporaryColumnName).ColumnName = cp.ColumnName
    Next

    ' Added columns go at the end of the table in the order they appear in the grid.
    For Each cp In addedColumns
      Dim dc = New Data.CustomDataColumn() With {.ColumnName = cp.ColumnName}
      DataTable.Columns.Add(dc)
    Next

    _columnNamesBeingEdited = Nothing

  End Sub

  Public Sub EditColumns()

    ' Without the template's DataGrid there is nothing to switch.
    If DataGrid Is Nothing Then Return

    SetValue(EditModeProperty, Editing.Columns)

    ' ItemsSource is detached first, since WPF does not allow changes to Items while ItemsSource
    ' is set.
    DataGrid.ItemsSource = Nothing
    DataGrid.Items.Clear()

    ' A second EditColumns call replaces the proxy list, dropping edits made in the earlier one.
    _columnNamesBeingEdited = GetCurrentColumnNames()
    DataGrid.ItemsSource = _columnNamesBeingEdited


    With DataGrid.Columns
      .Clear()
      'We add only a column for the name
      Dim tbColumn As New DataGridTextColumn() With {.Binding = New Binding("ColumnName"),
                                                     .Header = "Column name",
                                                     .CanUserSort = False}
      .Add(tbColumn)

    End With

  End Sub

  ''' <summary>
  ''' Shows the table's rows after applying any pending column edits, with one sortable text column
  ''' per named table column.
  ''' </summary>
  Public Sub EditRows()

    If DataGrid Is Nothing Then Return

    SetValue(EditModeProperty, Editing.Rows)

    DataGrid.ItemsSource = Nothing
    DataGrid.Items.Clear()

    ' Pending column edits must reach the table before its columns are read below, or the grid
    ' would show the old columns.
    UpdateColumns()

    DataGrid.ItemsSource = DataTable.DefaultView

    With DataGrid.Columns
      .Clear()
      For Each dc As DataColumn In DataTable.Columns
        If Not String.IsNullOrEmpty(dc.ColumnName) Then
          ' The bracketed path makes WPF read the value through the DataRowView string indexer, so
          ' a name with spaces or dots still binds.
          Dim textDataColumn As New DataGridTextColumn() With {.Binding = New Binding("[" & dc.ColumnName & "]"),
                                                               .Header = dc.ColumnName,
                                                               .CanUserSort = True}
          .Add(textDataColumn)
        End If
      Next dc
    End With

  End Sub

  Public Sub UpdateSourceXml()

    ' ReplaceWith needs a parent, so an element detached from any tree is left alone.
    If SourceElement IsNot Nothing AndAlso (SourceElement.Parent IsNot Nothing _
          And SourceElement.Name.LocalName.Equals("DataTable")) Then
      If DataTable IsNot Nothing Then
        ' Pending column edits are applied first, so the XML matches what the user sees.
        UpdateColumns()
        SourceElement.ReplaceWith(DataTable.ToXml())
      End If
    End If

  End Sub

  Private Sub CanInsertRow(ByVal sender As Object, ByVal e As CanExecuteRoutedEventArgs)

    Dim drView As System.Data.DataRowView = CType(e.Parameter, System.Data.DataRowView)

    ' The insert position comes from the table's row order, which matches the grid order only
    ' while the view has no sort.
    If String.IsNullOrEmpty(drView.DataView.Sort) Then
      e.CanExecute = True
    Else
      e.CanExecute = False
    End If

    e.Handled = True

  End Sub

  Private Sub InsertRow(ByVal sender As Object, ByVal e As ExecutedRoutedEventArgs)

    Dim drView As System.Data.DataRowView = CType(e.Parameter, System.Data.DataRowView)
    ' The new row goes in at the clicked row's index, so it appears just above that row.
    Dim index = drView.Row.Table.Rows.IndexOf(drView.Row)

    Dim newRow = drView.Row.Table.NewRow()

    ' Add the new row to the data table.
    drView.Row.Table.Rows.InsertAt(newRow, index)

  End Sub

  Private Sub CanDeleteRow(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)

    e.CanExecute = True
    e.Handled = True

  End Sub

  Private Sub DeleteRow(ByVal sender As Object, ByVal e As ExecutedRoutedEventArgs)

    Dim drView As System.Data.DataRowView = CType(e.Parameter, System.Data.DataRowView)
    ' Deleting through the view marks the row deleted in the table, and the view drops it from the
    ' grid.
    drView.Delete()
    e.Handled = True

  End Sub

#End Region

End Class

''' <summary>
''' Observable list of proxies, so rows the user adds in the column grid show up in the collection
''' UpdateColumns reads.
''' </summary>
Public Class ColumnProxyCollection
  Inherits ObservableCollection(Of ColumnProxy)

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(list As IList(Of ColumnProxy))
    MyBase.New(list)
  End Sub

End Class

''' <summary>
''' One column name as edited in the column grid; its identity is the name it had when the proxy was
''' built, or the typed name for a new grid row.
''' </summary>
Public Class ColumnProxy

  Dim _originalColumnName As String = String.Empty
  Dim _columnName As String = String.Empty

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(columnName As String)
    MyBase.New()

    _columnName = columnName
    _originalColumnName = columnName

  End Sub

  Public ReadOnly Property IsRenamed() As Boolean
    Get
      ' A proxy with no original name is a new column, never a rename, even once its name is
      ' typed.
      Return Not String.IsNullOrEmpty(_originalColumnName) AndAlso Not _originalColumnName.Equals(_columnName)
    End Get
  End Property

  Public ReadOnly Property OriginalColumnName() As String
    Get
      Return _originalColumnName
    End Get
  End Property

  Public ReadOnly Property TemporaryColumnName As String
    Get
      ' For example, "Price" gives "_Price_ToBeRenamed", used only between the two rename passes.
      Return $"_{_originalColumnName}_ToBeRenamed"
    End Get
  End Property

  Public Property ColumnName() As String
    Get
      Return _columnName
    End Get
    Set(value As String)
      _columnName = value

    End Set
  End Property


  ''' <summary>
  ''' Equality follows the same key as GetHashCode, so Except in UpdateColumns pairs a renamed proxy
  ''' with its column.
  ''' </summary>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean

    Dim cp As ColumnProxy = TryCast(obj, ColumnProxy)

    If cp IsNot Nothing Then
      If String.IsNullOrEmpty(_originalColumnName) Then
        Return String.Equals(_columnName, cp.ColumnName)
      Else
        Return String.Equals(_originalColumnName, cp.OriginalColumnName)
      End If
    End If

    Return False

  End Function

  Public Overrides Function GetHashCode() As Integer
    If String.IsNullOrEmpty(_originalColumnName) Then
      Return _columnName.GetHashCode()
    Else
      Return _originalColumnName.GetHashCode()
    End If
  End Function

End Class

''' <summary>
''' Contains commands used in the ui.
''' </summary>
Public Class DataTableCommands

  ''' <summary>
  ''' Routed commands for the row context menu; the row handlers in DataTableEditor cast the command
  ''' parameter to a DataRowView.
  ''' </summary>
  Public Shared ReadOnly InsertRow As RoutedCommand = New RoutedCommand()
  Public Shared ReadOnly DeleteRow As RoutedCommand = New RoutedCommand()

End Class
