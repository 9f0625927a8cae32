' Same startup step and usage upload as AutomateWorksApplication, but sends the
' AutomateWorksWorker usage record. Initialize runs before the base library setup, and upload
' errors are traced and swallowed rather than rethrown.
Imports System.Diagnostics
Imports System.Threading.Tasks
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.UsageRecorder
Imports SolbeLia.Library.UsageRecorder.FeatureUsageRecords

Public Class WorkerApplication : Inherits Application

    Friend Shared ReadOnly m_LoggingLevelSwitch As SourceSwitch
    Private Shared ReadOnly s_InitUsageProxySemaphore As New Object
    Private Shared s_FailedInitUsageProxyAttempts As Integer
#Region "Method"

    Friend Overloads Shared Sub InitLibraries()

        Initialize()
        Application.InitLibraries()

    End Sub

    Public Shared Async Function SendUsageReportAsync() As Task

        Try

            Trace.TraceInformation("Sending usage data...", GetType(Application).Name)

            Dim succeeded = Await UsageProxy.AutomateWorksWorker.UsageRecorder.SendUsageToServer()

            ' A false result writes nothing, so only a success or an exception leaves a trace
            ' entry.
            If succeeded Then
                Trace.TraceInformation("Sending usae data succeeded.", GetType(Application).Name)
            End If

        Catch ex As Exception

            ' The format string has one placeholder, so only ex.Message appears and the type name
            ' argument is not shown.
            Trace.TraceError("Failed to send usage data: {0}", ex.Message, GetType(Application).Name)

        End Try

    End Function

#End Region

End Class
