' Flushes the first LogTraceListener found in Trace.Listeners, looked up again on every run, and
' the command is always executable.
Imports SolbeLia.Interfaces.Application
Imports System.Diagnostics
Imports SolbeLia.Library

''' <summary>
''' Flush the log trace listener
''' </summary>
''' <remarks></remarks>
Public Class FlushCommandPresenter
    Inherits CommandPresenterBase

    Protected Overrides Function VerifyCanExecute(parameter As Object) As Boolean

        Return True

    End Function

    Protected Overrides Sub DoExecute(parameter As Object)

        ' The listener collection is non-generic, hence the cast to Object, and TryCast gives
        ' Nothing when no such listener exists.
        Dim logListener As LogTraceListener = TryCast(Trace.Listeners.Cast(Of Object)().Where(Function(l) TypeOf l Is LogTraceListener).FirstOrDefault(), LogTraceListener)
        If (logListener IsNot Nothing) Then
            logListener.Flush()
        End If

    End Sub

End Class
