Namespace SolbeLia.ObveVik

    Partial Public Class TableViewGridPresenter

        Private ReadOnly _outputUpdateDelegates As New Dictionary(Of String, List(Of Action(Of OutputTypeStatus?, String)))
        Private ReadOnly _pendingOutputStatus As New Dictionary(Of String, Tuple(Of String, OutputTypeStatus, String))

        ''' <summary>
        ''' Lets the presenter of an output (by its id) hear of the status and messages its steps
        ''' report.
        ''' </summary>
        Public Sub RegisterOutputUpdateDelegate(outputId As String, update As Action(Of OutputTypeStatus?, String))
            SyncLock _outputUpdateDelegates
                Dim handlers As List(Of Action(Of OutputTypeStatus?, String)) = Nothing
                If Not _outputUpdateDelegates.TryGetValue(outputId, handlers) Then
                    handlers = New List(Of Action(Of OutputTypeStatus?, String))
                    _outputUpdateDelegates.Add(outputId, handlers)
                End If
                handlers.Add(update)
            End SyncLock
        End Sub

        Public Sub UnregisterOutputUpdateDelegate(outputId As String, update As Action(Of OutputTypeStatus?, String))
            SyncLock _outputUpdateDelegates
                Dim handlers As List(Of Action(Of OutputTypeStatus?, String)) = Nothing
                If _outputUpdateDelegates.TryGetValue(outputId, handlers) Then handlers.Remove(update)
            End SyncLock
        End Sub

        ''' <summary>
        ''' The file, status and message reported for the output before its presenter existed;
        ''' Nothing when none was.
        ''' </summary>
        Public Function GetPendingOutputStatus(outputId As String) As Tuple(Of String, OutputTypeStatus, String)
            SyncLock _outputUpdateDelegates
                Dim pending As Tuple(Of String, OutputTypeStatus, String) = Nothing
                _pendingOutputStatus.TryGetValue(outputId, pending)
                Return pending
            End SyncLock
        End Function

    End Class

End Namespace
