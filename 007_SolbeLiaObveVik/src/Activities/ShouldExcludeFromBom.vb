' Matches BOM rows marked for exclusion from the BOM, and items through their rows, exposed as a
' workflow activity through the generic ConditionActivity.
Option Strict On
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
<ActivityGroupAttribute("Document Conditions")>
Public Class ShouldExcludeFromBom
    Inherits ConditionActivity(Of ShouldExcludeFromBomCondition)
End Class

Public Class ShouldExcludeFromBomCondition
    Inherits DocumentCondition

    Public Sub New(classifications As ClassificationsSection)
        MyBase.New(classifications)
    End Sub

    Protected Overrides Function AppliesTo(document As DocumentReference) As Boolean
        ' A bare document reference always gives False; only rows carry the ExcludeFromBom flag.
        Return False
    End Function

    Protected Overrides Function AppliesTo(row As BomRow) As Boolean
        Return row.ExcludeFromBom
    End Function

    Protected Overrides Function AppliesTo(item As Item) As Boolean
        If item.BomRow Is Nothing Then Return False
        ' An item without a BomRow gives False; otherwise its row's flag decides.
        Return AppliesTo(item.BomRow)
    End Function
End Class
End Namespace
