' Delegate type whose body receives a variable value as a string through Value.
Imports System.Activities

Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
Public Class VariableValueDelegate
    Inherits System.Activities.ActivityDelegate

    Public Property Value As DelegateInArgument(Of String)
End Class
End Namespace
