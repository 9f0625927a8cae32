' Lets the user pick, or create, one shared activity that reads the variable's value and one that
' writes it, for an activity-type variable target. The constructor builds one selection property
' for reading and one for writing. Each lists the children of the matching folder under the
' profile root's shared activities, and each can add a new activity to that folder. CommitChanges
' copies both current selections onto the target section and then runs the base commit.
Imports System.ComponentModel
Imports SolbeLia.ObveVik

Public Class ActivityVariableEditorPresenter
    Inherits VariableTargetTypeEditorPresenter(Of ActivityVariableTargetSection)

    Private _readActivity As SelectedSectionProperty(Of ActivitySection)

    Private _writeActivity As SelectedSectionProperty(Of ActivitySection)

    Friend Sub New(parent As VariableTargetPresenter)
        MyBase.New(parent)
        ' CommitChanges reads both fields, and both selection properties are handed CommitChanges,
        ' so both must be built before any commit can happen.
        CreateReadVariableProperty()
        CreateWriteVariableProperty()
    End Sub

    Public ReadOnly Property ReadActivity As SelectedSectionProperty(Of ActivitySection)
        Get
            Return _readActivity
        End Get
    End Property

    Public ReadOnly Property WriteActivity As SelectedSectionProperty(Of ActivitySection)
        Get
            Return _writeActivity
        End Get
    End Property

    Private Sub CreateReadVariableProperty()
        ' The presenter is reached through the parent chain here, while the write property reaches
        ' it through the application's active mode.
        Dim presenter As ProfileEditorModePresenter = Me.Parent.Parent.ProfileEditorModePresenter
        Dim addActivity As Func(Of CreateNewSection, ActivitySection) =
            Function(where)
                Dim variableTarget As VariableTargetSection = Me.Parent.VariableTarget
                Dim newActivity As ActivitySection
                Dim sharedActivities As SharedActivitiesSection = Me.Parent.Parent.SectionPresenter.Section.RootSection.SharedActivities
                ' Validation is suppressed while the activity is added and filled in.
                ' RebuildAndEnqueueValidation then queues one validation pass, and the Using block
                ' ends the suppression even if a step throws.
                Using presenter.Mode.SuppressValidation()
                    ' The new activity goes into the ReadVariable folder. Its target feature is a
                    ' lambda, so the mode's default for the variable target being edited is looked
                    ' up only when AddChild asks for it.
                    Dim activity As ActivitySection = sharedActivities.ReadVariable.AddChild(Of ActivitySection)(Function() presenter.Mode.GetDefaultTargetFeature(variableTarget), Nothing, Nothing)
                    activity.CreateChildren()
                    presenter.RebuildAndEnqueueValidation()
                    newActivity = activity
                End Using
                Return newActivity
            End Function
        ' The selection choices are computed from the shared ReadVariable folder each time they
        ' are asked for. The current choice comes from the target's ReadValueActivityRef, and each
        ' activity is wrapped so that it displays by its Name.
        _readActivity = New SelectedSectionProperty(Of ActivitySection)(ServiceContainer, AddressOf CommitChanges, Sub(section, editorClosed) Me.Parent.Parent.ProfileEditorModePresenter.RequestEditorForNewSection(section, editorClosed, False) _
            , Function() Me.Parent.Parent.SectionPresenter.Section.RootSection.SharedActivities.ReadVariable.Children.Select(Function(s) DirectCast(s, ActivitySection)), addActivity _
            , Function() Me.TargetType.ReadValueActivityRef, AddressOf Me.Parent.Parent.ProfileEditorModePresenter.TrySetSelectedProfileSection _
            , Nothing, Function(section) New SelectedSection(Of ActivitySection)(Me.ServiceContainer, section, Function(s) s.Name), Nothing, Nothing)
        _readActivity.CreateSections()
    End Sub

    Private Sub CreateWriteVariableProperty()
        ' Both DirectCasts throw InvalidCastException if the service container is not an
        ' Application or the active mode is not a ProfileEditorMode.
        Dim presenter As ProfileEditorModePresenter = DirectCast(DirectCast(ServiceContainer, Application).ActiveMode, ProfileEditorMode).Presenter
        Dim addActivity As Func(Of CreateNewSection, ActivitySection) =
            Function(where)
                Dim variableTarget As VariableTargetSection = Me.Parent.VariableTarget
                Dim newActivity As ActivitySection
                Dim sharedActivities As SharedActivitiesSection = Me.Parent.Parent.SectionPresenter.Section.RootSection.SharedActivities
                Using presenter.Mode.SuppressValidation()
                    ' This mirrors the read case but appends to the WriteVariable folder.
                    Dim activity As ActivitySection = sharedActivities.WriteVariable.AddChild(Of ActivitySection)(Function() presenter.Mode.GetDefaultTargetFeature(variableTarget), Nothing, Nothing)
                    activity.CreateChildren()
                    presenter.RebuildAndEnqueueValidation()
                    newActivity = activity
                End Using
                Return newActivity
            End Function
        _writeActivity = New SelectedSectionProperty(Of ActivitySection)(ServiceContainer, AddressOf CommitChanges, Sub(section, editorClosed) Me.Parent.Parent.ProfileEditorModePresenter.RequestEditorForNewSection(section, editorClosed, False) _
            , Function() Me.Parent.Parent.SectionPresenter.Section.RootSection.SharedActivities.WriteVariable.Children.Select(Function(s) DirectCast(s, ActivitySection)), addActivity _
            , Function() Me.TargetType.WriteValueActivityRef, AddressOf Me.Parent.Parent.ProfileEditorModePresenter.TrySetSelectedProfileSection _
            , Nothing, Function(section) New SelectedSection(Of ActivitySection)(Me.ServiceContainer, section, Function(s) s.Name), Nothing, Nothing)
        _writeActivity.CreateSections()
    End Sub

    ''' <summary>
    ''' The selections are assigned before MyBase.CommitChanges, so the base commit works with the
    ''' updated read and write activities.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        Me.TargetType.ReadValueActivity = _readActivity.SelectedSection
        Me.TargetType.WriteValueActivity = _writeActivity.SelectedSection
        MyBase.CommitChanges()
    End Sub


End Class
