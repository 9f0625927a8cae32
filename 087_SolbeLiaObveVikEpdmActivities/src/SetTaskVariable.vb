Imports System.Activities
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api

''' <summary>
''' Sets the value of a variable by key.
''' </summary>
''' <remarks>
''' Dictionary(Of String, String) variable is expected to be passed as a workflow variable.
''' </remarks>
<CLSCompliant(False)>
<ActivityGroup("Interact with EPDM")>
Public Class SetTaskVariable
    Inherits SetDictionaryItem(Of String, String)

    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
        Dim implementation = Me.GetObveVik(context)
        ' A pending cancel returns before the dictionary is written, so the variable keeps its
        ' previous value.
        If implementation IsNot Nothing AndAlso implementation.IsCancellationRequested Then
            Return
        End If

        MyBase.Execute(context)

        ' Key and value are read again after the base write only to send them to the trace
        ' listeners.
        Dim variableKey = Me.Key.Get(context)
        Dim variableValue = Me.Value.Get(context)

        Trace.WriteLine(Me.GetType().Name)
        Trace.WriteLine(String.Format("{0}: {1}", variableKey, variableValue))
    End Sub

End Class
