' Sends recorded usage data to the server when the application closes, writing the attempt and its
' outcome to the trace output.
Imports SolbeLia.Library.Application
Imports SolbeLia.Interfaces.Application

Imports SolbeLia.ObveVik.UsageProxy.ObveVik6

Namespace SolbeLia.ObveVik
	Partial Public Class Application
		Inherits ApplicationBase


		''' <summary>
		''' This is called automatically when the application exits.
		''' </summary>
		Private Async Sub CWApplication_Closed() Handles CWApplication.Closed
			Try
				Trace.WriteLine("Sending usae data...")
				' Only a True result is logged as success; a False result logs nothing further.
				If Await UsageRecorder.SendUsageToServer() Then
					Trace.WriteLine("Sending usae data succeeded.")
				End If
			Catch ex As Exception
				' Exceptions are caught here because an Async Sub has no caller to receive them,
				' so a failed send is only traced.
				Trace.WriteLine("Failed to send usage data: " & ex.Message)
			End Try
		End Sub

	End Class
End Namespace
