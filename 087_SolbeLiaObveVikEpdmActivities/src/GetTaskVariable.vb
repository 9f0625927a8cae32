Imports System.Activities
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api

''' <summary>
''' Gets the value of a variable by key.
''' </summary>
''' <remarks>
''' Dictionary(Of String, String) variable is expected to be passed as a workflow variable.
''' </remarks>
<CLSCompliant(False)>
<ActivityGroup("Interact with EPDM")>
Public Class GetTaskVariable
    Inherits GetDictionaryItem(Of String, String)

    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
        Dim implementation = Me.GetObveVik(context)
        ' A pending cancel returns before the base lookup runs. A missing host service does not
        ' block the lookup.
        If implementation IsNot Nothing AndAlso implementation.IsCancellationRequested Then
            Return
        End If

        MyBase.Execute(context)
    End Sub

End Class
