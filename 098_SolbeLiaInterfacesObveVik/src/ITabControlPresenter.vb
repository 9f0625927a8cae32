''' <summary>
''' A profile tab control tracking the selected tab by index.
''' </summary>
Public Interface ITabControlPresenter
    Inherits IProfileElementPresenter
    Property SelectedTabIndex() As Integer
End Interface
