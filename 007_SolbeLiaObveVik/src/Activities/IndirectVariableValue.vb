' Adds nothing to VariableValueBase and is listed under the Variables group.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

<ActivityGroup("Variables")>
Public Class IndirectVariableValue
    Inherits VariableValueBase

End Class

End Namespace
