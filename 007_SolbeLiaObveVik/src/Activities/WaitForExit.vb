' Blocks the workflow until a given process exits, optionally bounded by a millisecond timeout,
' and then completes. Cancellation is checked before the base step runs, and a disabled activity
' completes without waiting.
Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

	<ActivityGroup("Process")>
	Public Class WaitForExit
		Inherits ObveVikActivityBase

		<RequiredArgument>
		<Category("Input")>
		<Description("Process to wait for exit.")>
		Public Property Process As InArgument(Of Process) = New VisualBasicValue(Of Process)("Process")

		<Category("Timeout")>
		<Description("Timeout in Milliseconds to wait for process to exit.")>
		Public Property Timeout As InArgument(Of Integer)

		Protected Overrides Sub Execute(context As NativeActivityContext)
			' Returning here skips OnCompleted.
			If IsCancellationRequested(context) Then
				Return
			End If
			MyBase.Execute(context)

			If Not IsEnabled.Get(context) Then
				OnCompleted(context)
				Return
			End If

			Dim proc = Process.Get(context)
			Dim value = Timeout.Get(context)
			' A zero or negative timeout waits without limit. A timed wait can end with the
			' process still running.
			If value > 0 Then
				proc.WaitForExit(value)
			Else
				proc.WaitForExit()
			End If

			' Reached after either form of the wait returns.
			OnCompleted(context)
		End Sub

	End Class
End Namespace
