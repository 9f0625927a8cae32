''' <summary>
''' Observable list of Value items with no members beyond ObservableCollection.
''' </summary>
<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1010:CollectionsShouldImplementGenericInterface")> _
Public Class ValueCollection
    Inherits System.Collections.ObjectModel.ObservableCollection(Of Value)
End Class
