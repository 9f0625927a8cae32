''' <summary>
''' A table column with an Id and a display name.
''' </summary>
Public Interface ITableViewColumnPresenter
    Inherits Application.IPresenter
    ReadOnly Property Id() As String
    ReadOnly Property Name() As String
End Interface
