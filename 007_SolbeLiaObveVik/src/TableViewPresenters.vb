Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows.Media


Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A column of a table view grid. The grid addresses the cells of a row by the column's Id.
    ''' </summary>
    Public MustInherit Class TableViewColumnPresenter
        Inherits Library.PresenterBase

        Private ReadOnly _grid As TableViewGridPresenter

        Protected Sub New()
        End Sub

        Protected Sub New(grid As TableViewGridPresenter)
            MyBase.New(grid.ServiceContainer)
            _grid = grid
        End Sub

        Public ReadOnly Property Grid As TableViewGridPresenter
            Get
                Return _grid
            End Get
        End Property

        Public Overridable ReadOnly Property Id As String
            Get
                Return Name
            End Get
        End Property

        Public Overridable ReadOnly Property Name As String
            Get
                Return String.Empty
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A column whose cells are read from and written to the rows by the column itself.
    ''' </summary>
    Public MustInherit Class ValueColumnPresenter
        Inherits TableViewColumnPresenter

        Protected Sub New(grid As TableViewGridPresenter)
            MyBase.New(grid)
        End Sub

        Friend MustOverride Function GetValue(tableItem As TableViewItemPresenter) As Object

        Friend MustOverride Sub SetValue(tableItem As TableViewItemPresenter, value As Object)

    End Class

    ''' <summary>
    ''' A tab of the table view. Its content is the grid shown in the tab.
    ''' </summary>
    Public MustInherit Class TableViewTabPresenter
        Inherits Library.PresenterBase
        Implements Interfaces.ObveVik.ITableViewTabPresenter

        Private ReadOnly _tableView As TableViewPresenter
        Private _header As String

        Protected Sub New(tableView As TableViewPresenter, header As String)
            MyBase.New(tableView.ServiceContainer)
            _tableView = tableView
            _header = header
        End Sub

        Public ReadOnly Property TableView As TableViewPresenter
            Get
                Return _tableView
            End Get
        End Property

        Public ReadOnly Property Header As String Implements Interfaces.ObveVik.ITableViewTabPresenter.Header
            Get
                Return _header
            End Get
        End Property

        ''' <summary>
        ''' The id of the profile section (the item table) the tab shows.
        ''' </summary>
        Public Property SectionId As String

        Public ReadOnly Property ContentPresenter As TableViewGridPresenter
            Get
                Return GetContentPresenter()
            End Get
        End Property

        Protected MustOverride Function GetContentPresenter() As TableViewGridPresenter

        Public Overridable Sub OnActivated()
            ContentPresenter?.GotFocus()
        End Sub

        Public Overridable Sub OnDeactivated()
        End Sub

        ''' <summary>
        ''' Ends the edit in progress in the tab's grid, so the values reach the items.
        ''' </summary>
        Public Overridable Function FinishCurrentEdit(sender As Object) As Task
            Return Task.FromResult(0)
        End Function

    End Class

    ''' <summary>
    ''' A tab whose content is a grid of type T.
    ''' </summary>
    Public Class TableViewTabPresenter(Of T As TableViewGridPresenter)
        Inherits TableViewTabPresenter

        Private ReadOnly _content As T

        Public Sub New(tableView As TableViewPresenter, header As String, content As T)
            MyBase.New(tableView, header)
            _content = content
        End Sub

        Protected Overrides Function GetContentPresenter() As TableViewGridPresenter
            Return _content
        End Function

        Public Shadows ReadOnly Property ContentPresenter As T
            Get
                Return _content
            End Get
        End Property

        ''' <summary>
        ''' Reads the variables of the items again from their sources.
        ''' </summary>
        Protected Function RefreshVariablesAsync(items As IEnumerable(Of Item)) As Task
            Return Task.Run(Sub()
                                For Each item In items
                                    DirectCast(item, IVariableSource).InvalidateCacheItems()
                                Next
                            End Sub)
        End Function

        Protected Overridable Sub OnVariableValueSourceChanged()
            OnPropertyChanged(New PropertyChangedEventArgs("ContentPresenter"))
        End Sub

    End Class

End Namespace
