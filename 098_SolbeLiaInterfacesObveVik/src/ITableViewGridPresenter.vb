''' <summary>
''' A table grid holding a list of columns and its row items.
''' </summary>
Public Interface ITableViewGridPresenter
    Inherits Application.IPresenter
    ''' <summary>
    ''' Each row's Values are keyed by column Id.
    ''' </summary>
    ReadOnly Property Columns() As List(Of ITableViewColumnPresenter)
    ReadOnly Property Items() As IEnumerable(Of ITableViewItemPresenter)
End Interface
