' Named observable collection type holding MessagePump's pending operation wrappers.
Imports System.Collections.ObjectModel

Public Class PendingOperationCollection
    Inherits ObservableCollection(Of DispatcherOperationWrapper)
End Class
