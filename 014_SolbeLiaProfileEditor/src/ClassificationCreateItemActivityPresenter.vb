' Builds the list of create-item activity presenters for a classification section. The list holds
' one presenter for the section itself plus one inherited presenter for each ancestor
' classification whose CreateItemActivityRef is non-empty. ActivityRef reads and writes the
' wrapped classification's CreateItemActivityRef. ActivityTypeSection finds the create-item
' activity type on the enclosing ModeSection.
Imports SolbeLia.ObveVik

Public Class ClassificationCreateItemActivityPresenter : Inherits ClassificationActivityPresenter

    Protected Sub New(profileEditorModePresenter As ProfileEditorModePresenter, ByVal userMadeChanges As Action, ByVal classification As ClassificationSectionBase)
        MyBase.New(profileEditorModePresenter, userMadeChanges, classification)
    End Sub

    Public Shared Function FromClassification(profileEditorModePresenter As ProfileEditorModePresenter,  ByVal userMadeChanges As Action, ByVal classification As ClassificationSectionBase) As IEnumerable(Of ClassificationCreateItemActivityPresenter)
        Dim results As New List(Of ClassificationCreateItemActivityPresenter)
        results.Add(New ClassificationCreateItemActivityPresenter(profileEditorModePresenter, userMadeChanges, classification))

        ' The walk climbs Parent links and stops at the first parent that is not a
        ' ClassificationSectionBase, because TryCast then yields Nothing.
        Dim ancestor As ClassificationSectionBase = TryCast(classification.Parent, ClassificationSectionBase)
        While ancestor IsNot Nothing
            If Not String.IsNullOrEmpty(ancestor.CreateItemActivityRef) Then
                results.Add(New ClassificationInheritedCreateItemActivityPresenter(profileEditorModePresenter, userMadeChanges, ancestor))
            End If
            ancestor = TryCast(ancestor.Parent, ClassificationSectionBase)
        End While

        ' Reversal puts the outermost ancestor first and the section's own presenter last. For
        ' example, section C under B under A, with refs on A and B, gives A, B, C.
        results.Reverse()

        Return results
    End Function

    Public Overrides Property ActivityRef As String
        Get
            Return Classification.CreateItemActivityRef
        End Get
        Set(value As String)
            Classification.CreateItemActivityRef = value
        End Set
    End Property

    Public Overrides ReadOnly Property ActivityTypeSection As ActivityTypeSection
        Get
            Dim profileMode As ModeSection = Classification.FindParent(Of ModeSection)()
            Return profileMode.Activities.CreateItem
        End Get
    End Property
End Class

''' <summary>
''' Marks presenters built for ancestors rather than the edited section. Only this assembly can
''' create it, through FromClassification.
''' </summary>
Public Class ClassificationInheritedCreateItemActivityPresenter : Inherits ClassificationCreateItemActivityPresenter
    Friend Sub New(profileEditorModePresenter As ProfileEditorModePresenter, ByVal userMadeChanges As Action, ByVal classification As ClassificationSectionBase)
        MyBase.New(profileEditorModePresenter, userMadeChanges, classification)
    End Sub

End Class
