' Context menu command that replaces a list section with a regular list. It moves the selection to
' the new section's presenter when one is found, then removes the old section's presenter.
Imports SolbeLia.ObveVik

Public Class ConvertToRegularListMenuItem
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.ListSection.ConvertToRegularListMenuItem")
        ' Always enabled; unlike the text-file conversion, it checks no save state.
        MyBase.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Dim section = DirectCast(SectionPresenter.Section, ListSection)
        Dim regularListSection = section.ConvertToRegularList()

        Dim presenter = SectionPresenter.RootSectionPresenter.FindPresenter(regularListSection)

        If presenter IsNot Nothing Then
            ProfileEditorModePresenter.TrySetSelectedProfileSection(presenter)
        End If

        SectionPresenter.Remove()
    End Sub
End Class
