' Presents a command variable type section and its editor. The editor exposes an Activity property
' whose choices are one Nothing entry plus every activity section in the profile whose parent
' activity type is "OnCommand". The choice list is built once, in the editor's constructor.
' CommitChanges writes the selected activity back to the section.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class CommandVariableTypePresenter
    Inherits VariableTypePresenter(Of CommandVariableTypeSection)

    Friend Sub New(s As VariableSectionPresenter)
        MyBase.New(s.ServiceContainer, New CommandVariableTypeSection)
    End Sub
    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, type As CommandVariableTypeSection)
        MyBase.New(serviceContainer, type)
    End Sub

    Friend Overrides Function CreatePresenter(parent As PresenterBase) As IPresenter
        Return New CommandVariableTypeEditorPresenter(Me, DirectCast(parent, VariableEditorPresenter))
    End Function

End Class
Public Class CommandVariableTypeEditorPresenter
    Inherits VariableTypeEditorPresenter(Of CommandVariableTypeSection)

    Friend Sub New(variableType As CommandVariableTypePresenter, parent As VariableEditorPresenter)
        MyBase.New(variableType, parent)
        ' The Activity property and its choices are built here, once per editor instance.
        CreateActivityProperty()
    End Sub

    Private _activity As SelectedSectionProperty(Of ActivitySection)
    Public ReadOnly Property Activity As SelectedSectionProperty(Of ActivitySection)
        Get
            Return _activity
        End Get
    End Property
    Friend Overrides Sub CommitChanges()
        MyBase.CommitChanges()

        ' Whatever the property currently holds, including Nothing, replaces the section's
        ' activity.
        Me.VariableTypePresenter.VariableType.Activity = _activity.SelectedSection
    End Sub
    Friend Overrides Sub RevertChanges()
        MyBase.RevertChanges()

    End Sub


    Private Sub CreateActivityProperty()
        ' The create-new callback only marks the parent editor as having unsaved changes.
        Dim createNew = New Action(
                Sub()
                    Parent.UserMadeChanges()
                End Sub)
        Dim sectionsSelector = New Func(Of IEnumerable(Of ActivitySection))(
        Function()
            ' New ActivitySection(0) {} is a one-element array holding Nothing, so the list starts
            ' with a blank choice. Union then appends the matching activities and drops
            ' duplicates. Each activity's parent is cast to ActivityTypeSection, so an activity
            ' under any other parent type throws InvalidCastException.
            Return (New ActivitySection(0) {}) _
                .Union((Parent.SectionPresenter.RootSectionPresenter.Profile.Root).FindChildren(Of ActivitySection)().Where(Function(a) DirectCast(a.Parent, ActivityTypeSection).ActivityType = "OnCommand"))
        End Function)
        Dim sectionSelector As Func(Of ActivitySection, SelectedSection(Of ActivitySection)) =
            Function(section)
                ' The display name is read through a lambda when it is asked for, not copied here.
                Return New SelectedSection(Of ActivitySection)(Me.ServiceContainer, section, Function() section.Name)
            End Function
        Dim currentMode = Me.Parent.ProfileEditorModePresenter
        Dim propertyMode = Me.Parent.SectionPresenter.Section.RootSection.Modes.FindChildren(Of UserDefinedModeSection)().FirstOrDefault
        Dim currentSection = Me.Parent.SectionPresenter.Section
        ' The current value is given as the activity's Id, or an empty string when no activity is
        ' set. Navigation goes through TrySetSelectedProfileSection, and new sections are
        ' requested from the mode presenter. Nothing leaves the other options unset.
        _activity = New SelectedSectionProperty(Of ActivitySection)(
                                    Me.ServiceContainer,
                                    createNew,
                                    Sub(parent, callback) currentMode.RequestEditorForNewSection(parent, callback, False),
                                    sectionsSelector,
                                    Nothing,
                                    Function() If(Me.VariableTypePresenter.VariableType.Activity Is Nothing, String.Empty, Me.VariableTypePresenter.VariableType.Activity.Id),
                                    AddressOf currentMode.TrySetSelectedProfileSection,
                                    Nothing,
                                    sectionSelector,
                                    Nothing,
                                    Nothing)
        ' Populates the choices from sectionsSelector as the profile stands when the editor is
        ' created.
        _activity.CreateSections()
    End Sub
End Class
