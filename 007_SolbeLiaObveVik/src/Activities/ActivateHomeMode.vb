' Workflow activity that asks the ObveVik application to switch to home mode by handing
' ActivateHomeMode to EnqueueTask. The activity then completes as soon as that call returns.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library.Application
Imports System.Activities

Namespace SolbeLia.ObveVik.Activities

<ActivityGroup("Interact with ObveVik")>
Public Class ActivateHomeMode
    Inherits ActivateModeBase

    Protected Overrides Sub ActivateMode(context As NativeActivityContext)

        Dim garneria As SolbeLia.ObveVik.Application = GetObveVik(context).DocumentManagerMode.Application
        garneria.EnqueueTask(AddressOf garneria.ActivateHomeMode, "Activate home mode", Nothing, Nothing, False, False)
        OnCompleted(context)

    End Sub

End Class

End Namespace
