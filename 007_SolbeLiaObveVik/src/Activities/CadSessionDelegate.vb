Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities

Namespace SolbeLia.ObveVik.Activities

    ''' <summary> Delegate scheduled once a cad session is available. </summary>
    Public Class CadSessionDelegate
        Inherits ActivityDelegate

        ''' <summary>
        ''' Filled by name from the CadSession key that StartCadSession passes.
        ''' </summary>
        Public Property CadSession As DelegateInArgument(Of ICadSession)

        ''' <summary>
        ''' True when StartCadSession found an existing context.
        ''' </summary>
        Public Property CadSessionWasAlreadyRunning As DelegateInArgument(Of Boolean)

    End Class

End Namespace
