' Supplies a "Document Conditions" activity whose condition matches drawing documents, taking the
' classifications from the ObveVik object found in the activity context.
Option Strict On
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
<ActivityGroupAttribute("Document Conditions")>
Public Class IsDrawing
    Inherits ConditionActivity
    ''' <summary>
    ''' Each call builds a new DocumentTypeCondition, so it uses the classifications current at that
    ''' point in the run.
    ''' </summary>
    Protected Overrides Function CreateCondition(context As System.Activities.NativeActivityContext) As Api.Condition
        ' Matches only whole-document references of drawing type.
        Return New DocumentTypeCondition(GetObveVik(context).DocumentManagerMode.ModeSection.GetClassifications, DocumentType.Drawing)
    End Function
End Class
End Namespace
