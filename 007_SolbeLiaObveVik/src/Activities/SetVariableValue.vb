' Adds nothing to SetVariableValueBase, and differs from SetIndirectVariableValue only by
' attaching UsingVariableDesigner for design-time editing.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

<ActivityGroup("Variables")>
<Designer("SolbeLia.ObveVik.Activities.UsingVariableDesigner, SolbeLia.ObveVik.Activities")>
Public Class SetVariableValue
    Inherits SetVariableValueBase

End Class

End Namespace
