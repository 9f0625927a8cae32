''' <summary>
''' A profile element with a header that can be expanded or collapsed.
''' </summary>
Public Interface IGroupBoxPresenter
    Inherits IProfileElementPresenter
    ReadOnly Property Header() As String
    Property IsExpanded() As Boolean
End Interface
