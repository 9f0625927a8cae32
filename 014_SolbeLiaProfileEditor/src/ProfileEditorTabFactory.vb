' Builds the tab presenter for one group of profile sections and answers whether a given section
' falls within that group. The factory keeps the mode presenter and root sections passed at
' construction and hands both to each presenter it creates.
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.ObveVik.Tools
Friend Class ProfileEditorTabFactory
    Private ReadOnly _rootSections As IEnumerable(Of ProfileSection)
    Private ReadOnly _profileEditorModePresenter As Global.SolbeLia.ProfileEditor.ProfileEditorModePresenter


    Sub New(ByVal profileEditorModePresenter As ProfileEditorModePresenter, sections As IEnumerable(Of ProfileSection))
        _profileEditorModePresenter = profileEditorModePresenter
        _rootSections = sections
    End Sub

    Friend Function [CreateTabPresenter]() As Global.SolbeLia.ProfileEditor.RootSectionPresenter
        ' The tab is anchored at the current mode's profile root, but only the factory's root
        ' sections are passed on as its visible children.
        Return New SectionTabSectionPresenter(_profileEditorModePresenter, _profileEditorModePresenter.Mode.Profile.Root, _rootSections)
    End Function

    Public ReadOnly Property RootSections As IEnumerable(Of ProfileSection)
        Get
            Return _rootSections
        End Get
    End Property

    Public ReadOnly Property ProfileEditorModePresenter As Global.SolbeLia.ProfileEditor.ProfileEditorModePresenter
        Get
            Return _profileEditorModePresenter
        End Get
    End Property

    Friend Function ContainsSection(section As ProfileSection) As Boolean
        Dim isParentOf As IEnumerable(Of ObveVik.ProfileSection) = section.Parents()
        ' Intersect compares by the sections' default equality and drops duplicates, so the result
        ' is true when any section returned by section.Parents() is one of the root sections.
        Dim intersect As IEnumerable(Of ObveVik.ProfileSection) = _rootSections.Intersect(isParentOf)
        Return intersect.Any
    End Function
End Class
