Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Threading
Imports System.Threading.Tasks


Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A grid of rows in the table view: its columns, its top-level rows (each with its child rows),
    ''' the rows the user selected and the commands of its context menu.
    ''' </summary>
    Partial Public MustInherit Class TableViewGridPresenter

        Private ReadOnly _mode As DocumentManagerMode
        Private ReadOnly _tableView As TableViewPresenter
        Private ReadOnly _tab As TableViewTabPresenter
        Private ReadOnly _items As New ObservableCollection(Of TableViewItemPresenter)
        Private ReadOnly _columns As New TableViewColumnCollection
        Private ReadOnly _selectedItems As New ObservableCollection(Of TableViewItemPresenter)
        Private ReadOnly _contextMenuCommands As New ObservableCollection(Of Library.CommandPresenterBase)
        Private _title As String

        Protected Sub New(mode As DocumentManagerMode)
            MyBase.New(mode.Application)
            _mode = mode
        End Sub

        Protected Sub New(tableView As TableViewPresenter)
            MyBase.New(tableView.ServiceContainer)
            _tableView = tableView
            _mode = tableView.DocumentManagerModePresenter.Mode
        End Sub

        Protected Sub New(tab As TableViewTabPresenter)
            MyBase.New(tab.ServiceContainer)
            _tab = tab
            _tableView = tab.TableView
            _mode = tab.TableView.DocumentManagerModePresenter.Mode
        End Sub

        Public ReadOnly Property Mode As DocumentManagerMode
            Get
                Return _mode
            End Get
        End Property

        Public ReadOnly Property TableView As TableViewPresenter
            Get
                Return _tableView
            End Get
        End Property

        Public Property Title As String
            Get
                Return _title
            End Get
            Set(value As String)
                _title = value
                OnPropertyChanged(New PropertyChangedEventArgs("Title"))
            End Set
        End Property

        Public ReadOnly Property Items As ObservableCollection(Of TableViewItemPresenter)
            Get
                Return _items
            End Get
        End Property

        Public ReadOnly Property Columns As TableViewColumnCollection
            Get
                Return _columns
            End Get
        End Property

        Public ReadOnly Property SelectedItems As ObservableCollection(Of TableViewItemPresenter)
            Get
                Return _selectedItems
            End Get
        End Property

        Public ReadOnly Property SelectedItem As TableViewItemPresenter
            Get
                Return _selectedItems.FirstOrDefault()
            End Get
        End Property

        Public ReadOnly Property ContextMenuCommands As ObservableCollection(Of Library.CommandPresenterBase)
            Get
                Return _contextMenuCommands
            End Get
        End Property

        Public Overridable ReadOnly Property SelectFirstRow As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property ExpandAllNodesByDefault As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable Sub AddItem(item As TableViewItemPresenter)
            _items.Add(item)
        End Sub

        Public Sub Insert(index As Integer, item As TableViewItemPresenter)
            _items.Insert(index, item)
        End Sub

        Public Sub Remove(item As TableViewItemPresenter)
            _items.Remove(item)
            _selectedItems.Remove(item)
        End Sub

        Public Overridable Sub ClearItems()
            _selectedItems.Clear()
            _items.Clear()
        End Sub

        Public Overridable Sub GotFocus()
        End Sub

        ''' <summary>
        ''' Rebuilds the grid's rows from its source.
        ''' </summary>
        Public Overridable Function Update(token As CancellationToken, Optional onCompleted As Action = Nothing) As Task
            onCompleted?.Invoke()
            Return Task.FromResult(0)
        End Function

        Public Overridable Function GetColumnWidthSettings() As Library.Settings.Section
            Return Nothing
        End Function

        Public Overridable Function GetColumnSortSettings() As Library.Settings.Section
            Return Nothing
        End Function

        Protected Overridable Sub UpdateColumns()
        End Sub

        ''' <summary>
        ''' The row and its ancestors, the row first.
        ''' </summary>
        Public Function FindParents(item As TableViewItemPresenter) As IEnumerable(Of TableViewItemPresenter)
            Return FindParent(item)
        End Function

        ''' <summary>
        ''' Shows a message about the output of a row, given by its output name, in the grid's rows.
        ''' </summary>
        Public Sub UpdateOutput(outputName As String, message As String)
            Mode.Application.SubmitInfo(Me, "{0}: {1}", outputName, message)
        End Sub

        Friend Sub SelectItem(item As TableViewItemPresenter)
            If _selectedItems.Contains(item) Then Return
            _selectedItems.Add(item)
            OnItemSelected(item)
        End Sub

        Friend Sub DeselectItem(item As TableViewItemPresenter)
            If Not _selectedItems.Remove(item) Then Return
            OnItemDeselected(item)
        End Sub

        Friend Overridable Sub NotifySelectedItemsChanged()
            OnPropertyChanged(New PropertyChangedEventArgs("SelectedItems"))
            OnPropertyChanged(New PropertyChangedEventArgs("SelectedItem"))
        End Sub

        Friend Overridable Sub OnItemSelected(item As TableViewItemPresenter)
            NotifySelectedItemsChanged()
        End Sub

        Friend Overridable Sub OnItemDeselected(item As TableViewItemPresenter)
            NotifySelectedItemsChanged()
        End Sub

    End Class

End Namespace

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The columns of a grid, in display order; each column carries its own id.
    ''' </summary>
    Public Class TableViewColumnCollection
        Inherits ObservableCollection(Of TableViewColumnPresenter)

        Public Overloads Sub Add(id As String, column As TableViewColumnPresenter)
            Add(column)
        End Sub

        Public ReadOnly Property Values As IEnumerable(Of TableViewColumnPresenter)
            Get
                Return Me
            End Get
        End Property

    End Class

End Namespace
