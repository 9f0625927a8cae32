' Read-only view over a document list; changes to the wrapped list show through.
Imports System.Collections.ObjectModel

Public Class ReadOnlyDocumentCollection

    Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of Document)

    Friend Sub New(ByVal list As IList(Of Document))
        MyBase.New(list)
    End Sub

End Class
