' Delegate whose Item argument receives the item passed by the scheduling activity.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

    Public Class UsingItemDelegate
        Inherits ActivityDelegate

        Public Property Item As DelegateInArgument(Of IItem)

    End Class

End Namespace
