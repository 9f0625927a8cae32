''' <summary>
''' A table view tab with a header.
''' </summary>
Public Interface ITableViewTabPresenter
    Inherits Application.IPresenter
    ReadOnly Property Header() As String
End Interface
