' Builds the list of create-item-reference activity presenters for a classification section, in
' the same way as for create-item activities. The section always gets its own presenter, and each
' ancestor classification with a non-empty CreateItemReferenceActivityRef adds an inherited one.
' ActivityRef maps to CreateItemReferenceActivityRef on the wrapped classification.
' ActivityTypeSection resolves the CreateItemReference activity type from the enclosing
' ModeSection.
Imports SolbeLia.ObveVik

Public Class ClassificationCreateItemReferenceActivityPresenter : Inherits ClassificationActivityPresenter

    Protected Sub New(profileEditorModePresenter As ProfileEditorModePresenter, ByVal userMadeChanges As Action, ByVal classification As ClassificationSectionBase)
        MyBase.New(profileEditorModePresenter, userMadeChanges, classification)
    End Sub

    Public Shared Function FromClassification(profileEditorModePresenter As ProfileEditorModePresenter,  ByVal userMadeChanges As Action, _
                                              ByVal classification As ClassificationSectionBase) As IEnumerable(Of ClassificationCreateItemReferenceActivityPresenter)
        Dim results As New List(Of ClassificationCreateItemReferenceActivityPresenter)
        results.Add(New ClassificationCreateItemReferenceActivityPresenter(profileEditorModePresenter, userMadeChanges, classification))

        ' Ancestors are visited nearest first. An ancestor with an empty or Nothing reference is
        ' skipped, but the walk still continues above it.
        Dim ancestor As ClassificationSectionBase = TryCast(classification.Parent, ClassificationSectionBase)
        While ancestor IsNot Nothing
            If Not String.IsNullOrEmpty(ancestor.CreateItemReferenceActivityRef) Then
                results.Add(New ClassificationInheritedCreateItemReferenceActivityPresenter(profileEditorModePresenter, userMadeChanges, ancestor))
            End If
            ancestor = TryCast(ancestor.Parent, ClassificationSectionBase)
        End While

        ' After reversal the farthest qualifying ancestor comes first and the section's own
        ' presenter comes last.
        results.Reverse()

        Return results
    End Function

    Public Overrides Property ActivityRef As String
        Get
            Return Classification.CreateItemReferenceActivityRef
        End Get
        Set(value As String)
            Classification.CreateItemReferenceActivityRef = value
        End Set
    End Property

    Public Overrides ReadOnly Property ActivityTypeSection As ActivityTypeSection
        Get
            Dim profileMode As ModeSection = Classification.FindParent(Of ModeSection)()
            Return profileMode.Activities.CreateItemReference
        End Get
    End Property
End Class

''' <summary>
''' Distinguishes presenters created for ancestors. Its Friend constructor limits creation to this
''' assembly.
''' </summary>
Public Class ClassificationInheritedCreateItemReferenceActivityPresenter : Inherits ClassificationCreateItemReferenceActivityPresenter
    Friend Sub New(profileEditorModePresenter As ProfileEditorModePresenter, ByVal userMadeChanges As Action, ByVal classification As ClassificationSectionBase)
        MyBase.New(profileEditorModePresenter, userMadeChanges, classification)
    End Sub

End Class
