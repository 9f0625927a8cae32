Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor.UsageProxy

''' <summary>
''' Adds a new child section of type T to the section, in the current target feature, and opens its
''' editor.
''' </summary>
Public Class AddChildSectionMenuItem(Of T As ProfileSection)
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem, localizationPath As String)
        MyBase.New(parent, localizationPath)
        CanExecute = True
    End Sub

    Public Overrides ReadOnly Property IconResourceKey As Type
        Get
            Return GetType(T)
        End Get
    End Property

    ''' <summary>
    ''' Creates the section under the section with the parent id; createdSectionId, when given, is
    ''' the new section's id.
    ''' </summary>
    Protected Overridable Function CreateSection(mode As ProfileEditorMode, parentSectionId As String, createdSectionId As String) As T
        Dim parentSection = mode.Profile.Root.FindChild(parentSectionId, False)
        If parentSection Is Nothing Then parentSection = mode.Profile.Root
        Return parentSection.AddChild(Of T)(Function() mode.GetDefaultTargetFeature(parentSection), createdSectionId, Nothing)
    End Function

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        UsageProxy.ProfileEditor.ProfileSections.SectionCreated(GetType(T).Name)
        SectionPresenter.IsExpanded = True
        Dim modePresenter = ProfileEditorModePresenter
        Dim section = CreateSection(modePresenter.Mode, SectionPresenter.Section.Id, Nothing)
        modePresenter.Mode.Rebuild()
        modePresenter.RequestEditorForExistingSection(section, False)
    End Sub

End Class

''' <summary>
''' Deletes the section after asking the user.
''' </summary>
Public Class DeleteSectionContextMenuItem
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.DeleteSectionContextMenuItem")
        CanExecute = True
    End Sub

    Public ReadOnly Property Section As ProfileSectionPresenter
        Get
            Return SectionPresenter
        End Get
    End Property

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        ProfileEditorModePresenter.DeleteSection(SectionPresenter, True)
    End Sub

End Class

''' <summary>
''' Usage callbacks of the section pick lists, set by the application.
''' </summary>
Public NotInheritable Class SelectedSectionProperty

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Called when a new section was made from a pick list.
    ''' </summary>
    Public Shared Property LogOnNewSectionCreated As Action(Of CreateNewSection)

    ''' <summary>
    ''' Called when the editor of a referenced section is opened from a pick list.
    ''' </summary>
    Public Shared Property LogGotoReferencedSection As Action(Of ProfileSection)

End Class

''' <summary>
''' Usage callbacks of the profile tree and the pick lists, set by the application.
''' </summary>
Public NotInheritable Class SelectedSectionPropertyUsageRecorderCallbacks

    Private Sub New()
    End Sub

    Public Shared Property SectionSelected As Action(Of ProfileSection)
    Public Shared Property EditClicked As Action(Of ProfileSection)
    Public Shared Property CreateNewClicked As Action(Of Type)

End Class
