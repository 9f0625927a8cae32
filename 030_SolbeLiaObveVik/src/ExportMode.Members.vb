Imports System.Reactive.Linq
Imports SolbeLia.Interfaces.Application

Partial Public Class ExportMode

    ''' <summary>
    ''' Starts reading the root document's structure. Each feed of the reader is passed on; when it
    ''' completes, the task list is sent and the run completes.
    ''' </summary>
    Friend Sub ReadDocument()

        If IsWorking Then
            Throw New InvalidOperationException("Failed to read document: ExportMode is already working.")
        End If

        _currentWorker = _documentReader
        _stopAtWorker = Nothing
        _currentWorkerSubscription = _currentWorker.ObserveOn(Me.Dispatcher).Subscribe(AddressOf HandleDocumentReferenceFeed,
                                                                                     AddressOf NotifyOnError,
                                                                                     AddressOf DocumentReaderCompleted)
        _currentWorker.Start(True)

    End Sub

End Class
