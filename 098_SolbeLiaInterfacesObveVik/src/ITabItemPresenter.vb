''' <summary>
''' A profile tab with a header.
''' </summary>
Public Interface ITabItemPresenter
    Inherits IProfileElementPresenter
    ReadOnly Property Header() As String
End Interface
