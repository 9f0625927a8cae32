Imports System.Collections.ObjectModel

''' <summary>
''' The child items of a menu item presenter.
''' </summary>
Public Class MenuItemPresenterCollection
    Inherits ObservableCollection(Of IMenuItemPresenter)
End Class
