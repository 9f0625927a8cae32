Namespace SolbeLia.ObveVik

    Partial Public Class TableViewGridPresenter

        ''' <summary>
        ''' Passes the status of an output (by its id) to the presenters registered for it; when none
        ''' is, the file, status and message wait until one asks with GetPendingOutputStatus.
        ''' </summary>
        Friend Sub ReportOutputStatus(outputId As String, fullPath As String, status As OutputTypeStatus, message As String)
            Dim handlers As List(Of Action(Of OutputTypeStatus?, String)) = Nothing
            SyncLock _outputUpdateDelegates
                If _outputUpdateDelegates.TryGetValue(outputId, handlers) AndAlso handlers.Count > 0 Then
                    handlers = handlers.ToList()
                Else
                    handlers = Nothing
                    _pendingOutputStatus(outputId) = Tuple.Create(fullPath, status, message)
                End If
            End SyncLock
            If handlers Is Nothing Then Return
            For Each handler In handlers
                handler(status, message)
            Next
        End Sub

    End Class

End Namespace
