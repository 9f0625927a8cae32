' Adds nothing to VariableValueBase, and matches IndirectVariableValue except for attaching
' UsingVariableDesigner at design time.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

<ActivityGroup("Variables")>
<Designer("SolbeLia.ObveVik.Activities.UsingVariableDesigner, SolbeLia.ObveVik.Activities")>
Public Class VariableValue
    Inherits VariableValueBase

End Class

End Namespace
