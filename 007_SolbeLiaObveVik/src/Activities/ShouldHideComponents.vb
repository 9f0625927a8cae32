' Matches BOM rows whose component display state is Hide, and items through their rows, exposed as
' a workflow activity through the generic ConditionActivity.
Option Strict On
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
<ActivityGroupAttribute("Document Conditions")>
Public Class ShouldHideComponents
    Inherits ConditionActivity(Of ShouldHideComponentsCondition)
End Class

Public Class ShouldHideComponentsCondition
    Inherits DocumentCondition

    Public Sub New(classifications As ClassificationsSection)
        MyBase.New(classifications)
    End Sub

    Protected Overrides Function AppliesTo(document As DocumentReference) As Boolean
        ' A bare document reference always gives False, because only rows carry a display state
        ' here.
        Return False
    End Function

    Protected Overrides Function AppliesTo(row As BomRow) As Boolean
        ' Only Hide matches; any other state, Maintain included, gives False. An item without a
        ' BomRow also gives False.
        Return row.ComponentDisplayState = ComponentDisplayState.Hide
    End Function

    Protected Overrides Function AppliesTo(item As Item) As Boolean
        If item.BomRow Is Nothing Then Return False
        Return AppliesTo(item.BomRow)
    End Function
End Class
End Namespace
