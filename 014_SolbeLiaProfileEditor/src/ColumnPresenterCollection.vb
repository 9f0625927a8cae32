Imports System.Collections.ObjectModel

''' <summary>
''' Represents a collection of ColumnPresenter objects.
''' </summary>
Public Class ColumnPresenterCollection
    Inherits ObservableCollection(Of ColumnPresenter)

End Class
