' Builds an ITask that searches for documents using one SearchTaskType, a filter and a feed
' source.
Imports SolbeLia.Interfaces.Application

Public Interface IDocumentSearchWorker
    Function CreateSearchTask(ByVal taskType As SearchTaskType, ByVal taskListWorker As IObservable(Of IFeed), ByVal document As IDocument, ByVal searchFilter As DocumentSearchFilter) As ITask
End Interface
