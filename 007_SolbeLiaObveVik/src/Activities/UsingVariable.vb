' Adds nothing to UsingVariableBase, and matches UsingIndirectVariable except for attaching
' UsingVariableDesigner at design time.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

<ActivityGroup("Variables")>
<Designer("SolbeLia.ObveVik.Activities.UsingVariableDesigner, SolbeLia.ObveVik.Activities")>
Public Class UsingVariable
    Inherits UsingVariableBase

End Class
End Namespace
