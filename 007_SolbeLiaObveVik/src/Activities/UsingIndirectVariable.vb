' Adds nothing to UsingVariableBase and is grouped under Variables with no custom designer.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

<ActivityGroup("Variables")>
Public Class UsingIndirectVariable
    Inherits UsingVariableBase

End Class
End Namespace
