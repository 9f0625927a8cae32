' Matches BOM rows marked as virtual, and items through their rows, exposed as a workflow activity
' through the generic ConditionActivity.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
<ActivityGroupAttribute("Document Conditions")>
Public Class IsVirtual
    Inherits ConditionActivity(Of IsVirtualCondition)
End Class

Public Class IsVirtualCondition
    Inherits DocumentCondition

    Public Sub New(classifications As ClassificationsSection)
        MyBase.New(classifications)
    End Sub

    Protected Overrides Function AppliesTo(document As DocumentReference) As Boolean
        ' A bare document reference always gives False; only rows are tested.
        Return False
    End Function

    Protected Overrides Function AppliesTo(row As BomRow) As Boolean
        Return row.IsVirtual
    End Function

    Protected Overrides Function AppliesTo(item As Item) As Boolean
        If item.BomRow Is Nothing Then Return False
        ' An item without a BomRow gives False; otherwise its row's IsVirtual decides.
        Return AppliesTo(item.BomRow)
    End Function
End Class
End Namespace
