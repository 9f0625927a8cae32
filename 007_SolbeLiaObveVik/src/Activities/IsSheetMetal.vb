' Matches documents flagged as sheet metal, and rows and items through the document they
' reference, exposed as a workflow activity through the generic ConditionActivity.
Option Strict On
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
<ActivityGroupAttribute("Document Conditions")>
Public Class IsSheetMetal
    Inherits ConditionActivity(Of IsSheetMetalCondition)
End Class

Public Class IsSheetMetalCondition
    Inherits DocumentCondition

    Public Sub New(classifications As ClassificationsSection)
        MyBase.New(classifications)
    End Sub

    Protected Overrides Function AppliesTo(document As DocumentReference) As Boolean
        Return document.IsSheetMetal
    End Function

    Protected Overrides Function AppliesTo(row As BomRow) As Boolean
        ' Rows defer to their ReferencedDocument and items to their BomRow, so all three inputs
        ' end at document.IsSheetMetal; an item without a BomRow gives False.
        Return AppliesTo(row.ReferencedDocument)
    End Function

    Protected Overrides Function AppliesTo(item As Item) As Boolean
        If item.BomRow Is Nothing Then Return False
        Return AppliesTo(item.BomRow)
    End Function
End Class
End Namespace
