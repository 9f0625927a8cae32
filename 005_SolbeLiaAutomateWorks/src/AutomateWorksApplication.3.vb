' Sends usage data to a server in the background and logs the outcome through Trace. Any exception
' from the send is caught and logged instead of escaping the Async Sub.
Imports SolbeLia.Interfaces.Application

Imports SolbeLia.Library.Application

Public Class AutomateWorksApplication
    Inherits SolbeLia.Library.Application.Application

    Private Shared Async Sub SendUsageData()
        Try
            Trace.TraceInformation("Sending usage data...", GetType(SolbeLia.Library.Application.Application).Name)
            ' Success is logged only when the awaited call returns True. A False result logs
            ' nothing.
            If Await UsageProxy.AutomateWorks6.UsageRecorder.SendUsageToServer() Then
                Trace.TraceInformation("Sending usae data succeeded.", GetType(SolbeLia.Library.Application.Application).Name)
            End If
        Catch ex As Exception
            Trace.TraceError("Failed to send usage data: {0}", ex.Message, GetType(SolbeLia.Library.Application.Application).Name)
        End Try
    End Sub

End Class
