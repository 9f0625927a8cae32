' Sends usage data to a server in the background and writes the attempt, its success or any
' exception message to Trace.
Option Explicit On

Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml.XPath
Imports SolbeLia.Library.Common.PathCommon

Imports SolbeLia.Interfaces.Application.LoggingService
Imports SolbeLia.Interfaces.Application.EmailService
Imports SolbeLia.Interfaces.Application.LicensingService
Imports SolbeLia.Interfaces.ObveVik
Imports SolbeLia.Interfaces.Security

Namespace SolbeLia.ObveVik

    Partial Public Class Application
        Inherits SolbeLia.Library.Application.ApplicationBase

        ''' <summary>
        ''' Callers cannot await an Async Sub, so the Try block catches failures here instead of
        ''' letting them escape to the synchronization context.
        ''' </summary>
        Private Async Sub SendUsageReport()

            Try
                Trace.WriteLine("Sending usae data...")
                Dim result = Await SolbeLia.ObveVik.UsageProxy.ObveVik6.UsageRecorder.SendUsageToServer

                ' A False result writes no message at all.
                If result Then
                    Trace.WriteLine("Sending usae data succeeded.")

                End If

            Catch ex As Exception
                Trace.WriteLine("Failed to send usage data: " & ex.Message)

            End Try


        End Sub

    End Class
End Namespace
