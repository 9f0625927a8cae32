Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Media
Imports System.Windows.Threading

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A row of a table view grid. Its cells are addressed by column id; the numbered Col, cell
    ''' background and validation properties the views bind to read them through the column ids of
    ''' the grid, in column order.
    ''' </summary>
    Partial Public MustInherit Class TableViewItemPresenter

        Private Const ColumnCount As Integer = 50

        Private ReadOnly _tableView As TableViewGridPresenter
        Private ReadOnly _values As New Dictionary(Of String, Object)
        Private _rowBackground As Brush
        Private _isSelected As Boolean
        Private _isChecked As Boolean
        Private _rowNumber As Integer
        Private _iconResourceKey As String
        Private ReadOnly _messages As New ObservableCollection(Of Object)

        Protected Sub New(tableView As TableViewGridPresenter, rowBackground As Brush)
            MyBase.New(tableView.ServiceContainer)
            _tableView = tableView
            _rowBackground = rowBackground
            _children = New ObservableCollection(Of TableViewItemPresenter)
            _columnValues = New Object(ColumnCount - 1) {}
            _columnIds = New String(ColumnCount - 1) {}
            _cellBackgrounds = New Brush(ColumnCount - 1) {}
            _columnValidationLevels = New ValidationLevel?(ColumnCount - 1) {}
            _columnValidationTask = New DispatcherOperation(ColumnCount - 1) {}
            _columnValidationMessages = New String(ColumnCount - 1) {}
            UpdateColumnIds()
        End Sub

        Public ReadOnly Property TableView As TableViewGridPresenter
            Get
                Return _tableView
            End Get
        End Property

        Public Overridable ReadOnly Property Id As String
            Get
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property Children As ObservableCollection(Of TableViewItemPresenter)
            Get
                Return _children
            End Get
        End Property

        Public Property RowBackgroundBrush As Brush
            Get
                Return _rowBackground
            End Get
            Set(value As Brush)
                _rowBackground = value
                OnPropertyChanged(New PropertyChangedEventArgs("RowBackgroundBrush"))
            End Set
        End Property

        Public Property IconResourceKey As String
            Get
                Return _iconResourceKey
            End Get
            Set(value As String)
                _iconResourceKey = value
                OnPropertyChanged(New PropertyChangedEventArgs("IconResourceKey"))
            End Set
        End Property

        Public Property RowNumber As Integer
            Get
                Return _rowNumber
            End Get
            Set(value As Integer)
                _rowNumber = value
                OnPropertyChanged(New PropertyChangedEventArgs("RowNumber"))
            End Set
        End Property

        Public Property IsSelected As Boolean
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                If _isSelected = value Then Return
                If value Then [Select]() Else Deselect()
            End Set
        End Property

        Public Overridable Property IsChecked As Boolean
            Get
                Return _isChecked
            End Get
            Set(value As Boolean)
                If _isChecked = value Then Return
                _isChecked = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsChecked"))
            End Set
        End Property

        Public Overridable Sub [Select]()
            _isSelected = True
            OnPropertyChanged(New PropertyChangedEventArgs("IsSelected"))
            _tableView?.SelectItem(Me)
        End Sub

        Public Overridable Sub Deselect()
            _isSelected = False
            OnPropertyChanged(New PropertyChangedEventArgs("IsSelected"))
            _tableView?.DeselectItem(Me)
        End Sub

        ''' <summary>
        ''' A copy of the row for another place in the grid; rows that can be copied override this.
        ''' </summary>
        Friend Overridable Function Clone() As TableViewItemPresenter
            Return Nothing
        End Function

        ''' <summary>
        ''' The cell values by column id.
        ''' </summary>
        Public ReadOnly Property Values As IDictionary(Of String, Object)
            Get
                Return _values
            End Get
        End Property

        Default Public Property Item(columnId As String) As Object
            Get
                Return ColumnValue(columnId)
            End Get
            Set(value As Object)
                ColumnValue(columnId) = value
            End Set
        End Property

        ''' <summary>
        ''' The value of the cell in the column: a value column reads it from the row, any other
        ''' column keeps what was set.
        ''' </summary>
        Public Overridable Property ColumnValue(columnId As String) As Object
            Get
                If columnId Is Nothing Then Return Nothing
                Dim column = TryCast(FindColumn(columnId), ValueColumnPresenter)
                If column IsNot Nothing Then Return column.GetValue(Me)
                Dim value As Object = Nothing
                _values.TryGetValue(columnId, value)
                Return value
            End Get
            Set(value As Object)
                If columnId Is Nothing Then Return
                Dim column = TryCast(FindColumn(columnId), ValueColumnPresenter)
                If column IsNot Nothing Then
                    column.SetValue(Me, value)
                Else
                    _values(columnId) = value
                End If
                Dim index = Array.IndexOf(_columnIds, columnId)
                If index >= 0 Then _columnValues(index) = Nothing
                OnPropertyChanged(New PropertyChangedEventArgs("Item[]"))
            End Set
        End Property

        Private Function FindColumn(columnId As String) As TableViewColumnPresenter
            If _tableView Is Nothing Then Return Nothing
            Return _tableView.Columns.FirstOrDefault(Function(c) c.Id = columnId)
        End Function

        ''' <summary>
        ''' Takes the column ids from the grid's columns, in column order.
        ''' </summary>
        Friend Sub UpdateColumnIds()
            Array.Clear(_columnIds, 0, _columnIds.Length)
            Array.Clear(_columnValues, 0, _columnValues.Length)
            If _tableView Is Nothing Then Return
            Dim index = 0
            For Each column In _tableView.Columns
                If index >= ColumnCount Then Exit For
                _columnIds(index) = column.Id
                index += 1
            Next
        End Sub

        Protected Sub RequestUpdateColumn(index As Integer, callback As Action(Of Object))
            callback(ColumnValue(_columnIds(index)))
        End Sub

        ''' <summary>
        ''' Cells have no background of their own; Transparent marks the cell as answered.
        ''' </summary>
        Protected Sub RequestUpdateCellBackground(index As Integer, callback As Action(Of Brush))
            callback(If(GetCellBackground(_columnIds(index)), Brushes.Transparent))
        End Sub

        Protected Overridable Function GetCellBackground(columnId As String) As Brush
            Return Nothing
        End Function

        Protected Function RequestUpdateValidation(index As Integer, callback As Action(Of ValidationLevel, String)) As DispatcherOperation
            Dim level As ValidationLevel = ValidationLevel.Ok
            Dim message As String = Nothing
            GetColumnValidation(_columnIds(index), level, message)
            callback(level, message)
            Return Nothing
        End Function

        Protected Overridable Sub GetColumnValidation(columnId As String, ByRef level As ValidationLevel, ByRef message As String)
        End Sub

        ''' <summary>
        ''' The row and all rows below it, depth first.
        ''' </summary>
        Public Iterator Function RecurseChildren() As IEnumerable(Of TableViewItemPresenter)
            Yield Me
            For Each child In _children
                For Each descendant In child.RecurseChildren()
                    Yield descendant
                Next
            Next
        End Function

        ''' <summary>
        ''' Messages shown for the row (errors, warnings, information).
        ''' </summary>
        Public ReadOnly Property Messages As ObservableCollection(Of Object)
            Get
                Return _messages
            End Get
        End Property

        Public Sub AddMessage(message As Object, Optional replaceSameType As Boolean = False)
            If replaceSameType Then
                For Each existing In _messages.Where(Function(m) m.GetType() Is message.GetType()).ToList()
                    _messages.Remove(existing)
                Next
            End If
            _messages.Add(message)
        End Sub

    End Class

End Namespace
