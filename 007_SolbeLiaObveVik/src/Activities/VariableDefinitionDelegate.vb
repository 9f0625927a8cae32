' Delegate type for bodies that take one variable definition, filled from the dictionary key
' VariableDefinition by UsingVariableDefinition and ForEachVariableActivityBase.
Option Strict On
Option Explicit On

Imports System.Activities
Imports System.Activities.Validation

Namespace SolbeLia.ObveVik.Activities

    Public Class VariableDefinitionDelegate
        Inherits ActivityDelegate

        Public Property VariableDefinition() As DelegateInArgument(Of Api.IVariableDefinition)

    End Class

End Namespace
