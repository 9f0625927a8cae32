' Observable list of tree nodes, so bound views can track additions.
Imports System.Collections.ObjectModel

Public Class HierarchicalDataItemCollection
    Inherits ObservableCollection(Of IHierarchicalDataItem)


End Class
