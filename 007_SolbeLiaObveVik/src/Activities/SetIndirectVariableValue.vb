' Adds nothing to SetVariableValueBase and is listed under the Variables group.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

<ActivityGroup("Variables")>
Public Class SetIndirectVariableValue
    Inherits SetVariableValueBase

End Class
End Namespace
