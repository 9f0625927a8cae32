' Sends recorded usage data to a server asynchronously, tracing the start, a success and any
' exception message so that nothing is thrown out of the Async Sub.
Imports Microsoft.Practices.Unity

Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports SolbeLia.ObveVik.UsageProxy.ObveVik6
Imports SolbeLia.Interfaces.ObveVik

Imports System.Windows.Threading
Imports System.Reactive.Disposables
Imports System.Reactive.Threading
Imports System.Diagnostics
Imports SolbeLia.ObveVik.Mockup
Imports SolbeLia.Library.Common

Namespace SolbeLia.ObveVik
    Public Class Application
        Inherits ApplicationBase

        Private Async Sub SendUsageData()
            System.Diagnostics.Trace.WriteLine("Sending usae data...")
            Try
                Dim success As Boolean = Await UsageRecorder.SendUsageToServer
                ' A False result writes no trace line, so only thrown exceptions are reported as
                ' failures.
                If success Then
                    Trace.WriteLine("Sending usae data succeeded.")
                End If
            Catch ex As Exception
                Trace.WriteLine("Failed to send usage data: " & ex.Message)
            End Try
        End Sub
    End Class
End Namespace
