' Extends the checkable table-view grid so that each item or row update, once the base update
' completes, is followed by HardCodedUpdate on it.
Imports SolbeLia.Interfaces
Namespace SolbeLia.ObveVik
   Public Class CopyGridPresenter
      Inherits CheckableTableViewGridPresenter

      Protected Overrides Async Function UpdateCollectionOrRowAsync(ByVal collectionItem As ICollectionItem, ByVal row As TaskRowPresenter) As Threading.Tasks.Task
         Await MyBase.UpdateCollectionOrRowAsync(collectionItem, row)
         Me.HardCodedUpdate(collectionItem, row)
      End Function
   End Class

End Namespace
