' Sends usage statistics to a server and logs when the send starts and when it succeeds, all under
' the Application type name. Any exception raised while sending is caught and logged as an error
' instead of reaching the caller.
Imports System.Threading.Tasks
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Presenter
Imports SolbeLia.ObveVik.Settings
Imports SolbeLia.ObveVik.Views
Imports SolbeLia.EnterpriseLibrary
Imports SolbeLia.Library
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Message

Namespace SolbeLia.ObveVik
Public Class Application
    Inherits ApplicationBase

    Private Shared Async Function SendUsageStats() As Task
        Try
            Logging.LogVerbose("Sending usage data...", GetType(Application).Name)
            Dim success = Await SolbeLia.ObveVik.UsageProxy.ObveVik6.UsageRecorder.SendUsageToServer()
            ' A False result writes no log entry, so only a successful send produces the second
            ' verbose message.
            If success Then
                Logging.LogVerbose("Sending usae data succeeded.", GetType(Application).Name)
            End If
        Catch ex As Exception
            Logging.LogError("Failed to send usage data: " & ex.Message, GetType(Application).Name)
        End Try
    End Function
End Class

End Namespace
