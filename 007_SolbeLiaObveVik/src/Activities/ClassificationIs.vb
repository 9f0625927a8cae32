' Tests documents, BOM rows and items against a classification section named by reference, and
' exposes that test as a workflow activity. The activity reads the reference each time it runs and
' builds a ClassificationIsCondition over the classifications of the current mode section. Each
' evaluation looks the section up again by that reference and hands the row or item to the
' section's own AppliesTo, passing the shared DummyLogger instance.
Option Strict On
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports System.Diagnostics

Namespace SolbeLia.ObveVik.Activities
Public Class ClassificationIsCondition
    Inherits DocumentCondition

    ''' <summary>
    ''' Reference of the section to find among Classifications; it is looked up on every evaluation,
    ''' not resolved once at construction.
    ''' </summary>
    Private _classificationRef As String

    Public Sub New(classifications As ClassificationsSection, classificationRef As String)
        MyBase.New(classifications)
        _classificationRef = classificationRef
    End Sub

    Protected Overrides Function AppliesTo(document As DocumentReference) As Boolean
        ' Null input is traced as a warning inside a TraceCategory block and counts as not
        ' matching instead of throwing.
        If document Is Nothing Then
            Using New TraceCategory
                Trace.TraceWarning("Cannot evaluate condition. Document is null.")
            End Using
            Return False
        End If

        ' A reference that names no section also gives False, so an unknown reference never
        ' matches anything.
        Dim classificationSection As ClassificationSectionBase = Classifications.FindChild(Of ClassificationSectionBase)(_classificationRef)
        If classificationSection Is Nothing Then
            Return False
        End If
        Dim logger = ClassificationSectionBase.DummyLogger.Instance
        ' A document is tested through its BomRow form, so every overload ends in the section's
        ' test on a row or an item.
        Return classificationSection.AppliesTo(document.ToBomRow, logger)
    End Function

    Protected Overrides Function AppliesTo(row As BomRow) As Boolean
        If row Is Nothing Then
            Using New TraceCategory
                Trace.TraceWarning("Cannot evaluate condition. Row is null.")
            End Using
            Return False
        End If

        Dim logger = ClassificationSectionBase.DummyLogger.Instance
        Dim classificationSection As ClassificationSectionBase = Classifications.FindChild(Of ClassificationSectionBase)(_classificationRef)
        If classificationSection Is Nothing Then
            Return False
        End If

        Return classificationSection.AppliesTo(row, logger)
    End Function

    Protected Overrides Function AppliesTo(item As Item) As Boolean
        If item Is Nothing Then
            Using New TraceCategory
                Trace.TraceWarning("Cannot evaluate condition. Item is null.")
            End Using
            Return False
        End If

        Dim classificationSection As ClassificationSectionBase = Classifications.FindChild(Of ClassificationSectionBase)(_classificationRef)
        If classificationSection Is Nothing Then
            Return False
        End If
        Dim logger = ClassificationSectionBase.DummyLogger.Instance

        Return classificationSection.AppliesTo(item, logger)
    End Function
End Class

<ActivityGroupAttribute("Document Conditions")>
<Designer("SolbeLia.ObveVik.Activities.ClassificationIsDesigner, SolbeLia.ObveVik.Activities")>
Public Class ClassificationIs
    Inherits ConditionActivity

    Public Property ClassificationRef As InArgument(Of String)

    Protected Overrides Function CreateCondition(context As System.Activities.NativeActivityContext) As Api.Condition
        ' The reference is evaluated per execution; null or empty stops the activity with an
        ' ArgumentException before any condition is built.
        Dim reference As String = ClassificationRef.Get(context)
        If String.IsNullOrEmpty(reference) Then
            Throw New ArgumentException("Classification is not set.")
        End If
        Return New ClassificationIsCondition(GetObveVik(context).DocumentManagerMode.ModeSection.GetClassifications, reference)
    End Function
End Class
End Namespace
