' Delegate type whose single GeneratedNumber argument receives the value that GenerateNumber
' passes under that key.
Option Strict On
Option Explicit On

Imports System.Activities
Imports System.Activities.Validation

Namespace SolbeLia.ObveVik.Activities

    Public Class UseGeneratedNumberDelegate
        Inherits ActivityDelegate

        Public Property GeneratedNumber() As DelegateInArgument(Of String)

    End Class

End Namespace
