' Delegate type whose body receives one variable through its Variable argument.
Imports System.Activities

Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
Public Class VariableDelegate
    Inherits System.Activities.ActivityDelegate

    Public Property Variable As DelegateInArgument(Of IVariable)
End Class
End Namespace
