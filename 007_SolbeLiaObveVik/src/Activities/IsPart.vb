' Workflow condition that matches part documents, and rows and items through the document they
' reference, by building a DocumentTypeCondition for DocumentType.Part.
Option Strict On
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api
' Condition Activity
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
<ActivityGroupAttribute("Document Conditions")>
Public Class IsPart
    Inherits ConditionActivity

    Protected Overrides Function CreateCondition(context As System.Activities.NativeActivityContext) As Api.Condition
        ' The classifications come from the current mode section, though DocumentTypeCondition
        ' does not consult them.
        Return New DocumentTypeCondition(GetObveVik(context).DocumentManagerMode.ModeSection.GetClassifications, DocumentType.Part)
    End Function
End Class
End Namespace
