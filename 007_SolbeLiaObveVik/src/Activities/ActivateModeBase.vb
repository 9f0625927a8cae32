' Base for activities that switch the application mode. Execute returns at once, without
' completing, when cancellation was requested. It completes without acting when IsEnabled is
' False, and otherwise hands over to the subclass's ActivateMode.
Imports System.Activities

Namespace SolbeLia.ObveVik.Activities

Public MustInherit Class ActivateModeBase
    Inherits ObveVikActivityBase

    Protected Sub New()
    End Sub

    Protected Overrides Sub Execute(context As NativeActivityContext)

        Dim garneRiaImplementation As ObveVikImplementation = GetObveVik(context)
        If garneRiaImplementation IsNot Nothing AndAlso garneRiaImplementation.IsCancellationRequested Then
            Return
        End If
        MyBase.Execute(context)
        If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Return
        End If

        ActivateMode(context)

    End Sub

    ''' <summary>
    ''' The base does not complete the activity after this call, so each override must call
    ''' OnCompleted itself or schedule work that does.
    ''' </summary>
    Protected MustOverride Sub ActivateMode(context As NativeActivityContext)

End Class

End Namespace
