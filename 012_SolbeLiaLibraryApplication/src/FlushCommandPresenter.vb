' Command that flushes the first LogTraceListener found in Trace.Listeners. When no such listener
' is registered, executing it does nothing.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports System.Linq

Namespace SolbeLia.Library.Application
	Public Class FlushCommandPresenter
		Inherits CommandPresenterBase

		Public Sub New(ByVal app As IApplication)
			MyBase.New(app)
		End Sub

		Protected Overrides Function VerifyCanExecute(ByVal parameter As Object) As Boolean
			Return True
		End Function

		Protected Overrides Sub DoExecute(ByVal parameter As Object)
			' Cast(Of Object) turns the non-generic listener collection into a sequence that LINQ
			' can filter by type.
			Dim listeners = From l In Trace.Listeners.Cast(Of Object)() Where TypeOf l Is LogTraceListener
			' FirstOrDefault yields Nothing on an empty match, which the check below relies on.
			Dim listener = TryCast(listeners.FirstOrDefault(), LogTraceListener)
			If listener IsNot Nothing Then
				listener.Flush()
			End If
		End Sub
	End Class
End Namespace
