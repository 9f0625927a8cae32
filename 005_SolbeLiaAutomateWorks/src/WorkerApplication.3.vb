''' <summary>
''' Sends worker usage data to a server in the background and logs the attempt through Trace.
''' Success is logged only when the awaited call returns True, and any exception's message is logged
''' instead of escaping the Async Sub.
''' </summary>
Public Class WorkerApplication
    Inherits SolbeLia.Library.Application.Application

    Private Shared Async Sub SendUsageData()
        Try
            Trace.TraceInformation("Sending usage data...", GetType(SolbeLia.Library.Application.Application).Name)
            If Await UsageProxy.AutomateWorksWorker.UsageRecorder.SendUsageToServer() Then
                Trace.TraceInformation("Sending usae data succeeded.", GetType(SolbeLia.Library.Application.Application).Name)
            End If
        Catch ex As Exception
            Trace.TraceError("Failed to send usage data: {0}", ex.Message, GetType(SolbeLia.Library.Application.Application).Name)
        End Try
    End Sub

End Class
