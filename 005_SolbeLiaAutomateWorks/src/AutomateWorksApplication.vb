' Extends the shared Application with a startup step that runs Initialize before the base library
' setup, and sends the AutomateWorks6 usage record to the server. Send errors are written to the
' trace and swallowed, so code awaiting the task never sees an exception.
Imports System.Diagnostics
Imports System.Threading.Tasks
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.UsageRecorder
Imports SolbeLia.Library.UsageRecorder.FeatureUsageRecords

Public Class AutomateWorksApplication : Inherits Application

    Friend Shared ReadOnly m_LoggingLevelSwitch As SourceSwitch
    Private Shared ReadOnly s_InitUsageProxySemaphore As New Object
    Private Shared s_FailedInitUsageProxyAttempts As Integer
#Region "Method"

    Friend Overloads Shared Sub InitLibraries()

        Initialize()
        ' Qualifying with Application calls the base shared method; an unqualified call here would
        ' resolve to this overload and recurse.
        Application.InitLibraries()

    End Sub

    Public Shared Async Function SendUsageReportAsync() As Task

        Try

            Trace.TraceInformation("Sending usage data...", GetType(Application).Name)

            Dim succeeded = Await UsageProxy.AutomateWorks6.UsageRecorder.SendUsageToServer()

            If succeeded Then
                Trace.TraceInformation("Sending usae data succeeded.", GetType(Application).Name)
            End If

        Catch ex As Exception

            Trace.TraceError("Failed to send usage data: {0}", ex.Message, GetType(Application).Name)

        End Try

    End Function

#End Region

End Class
