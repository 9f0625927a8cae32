' Pairs an activity with a condition that matches hidden BOM rows, and items whose BOM row is
' hidden. The activity names its condition only through the generic base type.
Option Strict On
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
<ActivityGroupAttribute("Document Conditions")>
Public Class IsHidden
    Inherits ConditionActivity(Of IsHiddenCondition)
End Class

' Condition
Public Class IsHiddenCondition
    Inherits DocumentCondition

    Public Sub New(classifications As ClassificationsSection)
        MyBase.New(classifications)
    End Sub

    Protected Overrides Function AppliesTo(document As DocumentReference) As Boolean
        ' A document reference never matches.
        Return False
    End Function

    Protected Overrides Function AppliesTo(row As BomRow) As Boolean
        ' The hidden flag is read through IBomRow, so a row that does not implement it raises
        ' InvalidCastException.
        Return DirectCast(row, IBomRow).IsHidden
    End Function

    Protected Overrides Function AppliesTo(item As Item) As Boolean
        ' An item with no BOM row never matches.
        If item.BomRow Is Nothing Then Return False
        Return AppliesTo(item.BomRow)
    End Function
End Class
End Namespace
