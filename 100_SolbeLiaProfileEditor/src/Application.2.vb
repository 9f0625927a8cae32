' Sends usage data to a server in the background, logging the attempt, its success and any
' exception, so that failures do not propagate out of the class.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports SolbeLia.EnterpriseLibrary
Public Class Application
    Inherits ApplicationBase

    Private Async Sub SendUsage()
        Try
            Logging.LogInformation("Sending usae data...", GetType(Application).Name)
            ' An Async Sub cannot be awaited by its callers, so this Try/Catch is the only place
            ' failures are handled; a False result is not logged at all.
            Dim result = Await UsageProxy.ProfileEditor.UsageRecorder.SendUsageToServer()
            If result Then
                Logging.LogInformation("Sending usae data succeeded.", GetType(Application).Name)
            End If
        Catch ex As Exception
            Logging.LogError("Failed to send usage data: " & ex.Message, GetType(Application).Name)
        End Try
    End Sub
End Class
