' Matches documents, rows and items that stand for a cut list item, and exposes that test as a
' workflow activity through the generic ConditionActivity.
Option Strict On
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
<ActivityGroupAttribute("Document Conditions")>
Public Class IsCutListItem
    Inherits ConditionActivity(Of IsCutListItemCondition)
End Class

Public Class IsCutListItemCondition
    Inherits DocumentCondition

    Public Sub New(classifications As ClassificationsSection)
        MyBase.New(classifications)
    End Sub

    Protected Overrides Function AppliesTo(document As DocumentReference) As Boolean
        ' A document matches only through its Feature, so a document without one gives False.
        Return document.Feature IsNot Nothing AndAlso document.Feature.Type = FeatureType.CutListItem
    End Function

    Protected Overrides Function AppliesTo(row As BomRow) As Boolean
        ' Rows are judged by the IsCutListItem member of their IBomRow view rather than by the
        ' document test above; an item without a BomRow gives False.
        Return DirectCast(row, IBomRow).IsCutListItem
    End Function

    Protected Overrides Function AppliesTo(item As Item) As Boolean
        If item.BomRow Is Nothing Then Return False
        Return AppliesTo(item.BomRow)
    End Function
End Class
End Namespace
