''' <summary>
''' A table row with a nesting level, an icon resource key, and values keyed by column.
''' </summary>
Public Interface ITableViewItemPresenter
    Inherits Application.IPresenter
    Property Level() As Integer
    Property IconResourceKey() As String
    ReadOnly Property Values() As Dictionary(Of String, Object)
End Interface
