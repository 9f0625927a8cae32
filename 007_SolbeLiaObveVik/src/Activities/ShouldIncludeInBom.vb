' Matches BOM rows not marked for exclusion from the BOM, and items through their rows, exposed as
' a workflow activity through the generic ConditionActivity.
Option Strict On
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
<ActivityGroupAttribute("Document Conditions")>
Public Class ShouldIncludeInBom
    Inherits ConditionActivity(Of ShouldIncludeInBomCondition)
End Class

Public Class ShouldIncludeInBomCondition
    Inherits DocumentCondition

    Public Sub New(classifications As ClassificationsSection)
        MyBase.New(classifications)
    End Sub

    Protected Overrides Function AppliesTo(document As DocumentReference) As Boolean
        Return False
    End Function

    Protected Overrides Function AppliesTo(row As BomRow) As Boolean
        ' Only for rows is this the opposite of ShouldExcludeFromBom: for a bare document
        ' reference, or an item without a BomRow, both conditions give False.
        Return Not row.ExcludeFromBom
    End Function

    Protected Overrides Function AppliesTo(item As Item) As Boolean
        If item.BomRow Is Nothing Then Return False
        Return AppliesTo(item.BomRow)
    End Function
End Class
End Namespace
