' Builds the presenter objects a profile editor binds to when it shows a feature's settings and
' its attribute overrides. FeatureSettingsEditor walks the section tree and creates one
' FeatureSettingGroupEditor for each section that has at least one setting section among its
' direct children. Each group then wraps those children in value editors, and
' FeatureSettingValueEditor(Of T) converts the section's stored string to T and back.
' AttributeOverridesEditor sorts an external feature's overrides into one group per target
' section, and each override's reset command removes it from both the model and its group. All
' grouping runs in constructors, so the groups show the model as it was when the editor was built.
Imports System.Collections.ObjectModel
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

''' <summary>
''' Editor facade for the <see cref="FeatureSettingSection"/> editor
''' </summary>
Public Class FeatureSettingsEditor

    Private _parentEditor As EditorPresenter
    Private _feature As FeatureSection
    Private _settingGroups As New List(Of FeatureSettingGroupEditor)

    Friend Sub New(parentEditor As EditorPresenter, feature As FeatureSection)
        _feature = feature
        ' The parent must be assigned before ResolveGroups runs, because each group built there
        ' reads ParentEditor back through this instance to create its value editors.
        _parentEditor = parentEditor
        ResolveGroups()
    End Sub

    ''' <summary>
    ''' Gets all setting groups. A group is created below e.g. <see cref="FeatureSection"/> or <see cref="ConditionSection"/> containing a collection of <see cref="FeatureSettingSection"/>'s
    ''' </summary>
    Private Sub ResolveGroups()
        Dim featureForSettings As FeatureSection = GetFeatureForFeatureSettings()
        ' A derived class may return Nothing here, and then SettingGroups stays empty.
        If featureForSettings IsNot Nothing Then
            ResolveGroupsAction(featureForSettings)
        End If
    End Sub

    ''' <summary>
    ''' Resolves all settings for all the sections below the section containing <see cref="FeatureSettingSection"/>'s
    ''' </summary>
    Private Sub ResolveGroupsAction(section As FeatureSection)
        ' The group is created lazily, so a section whose children include no setting section gets
        ' no group.
        Dim groupForCurrentFeature As FeatureSettingGroupEditor = Nothing

        For Each childSection As FeatureSection In section.Children
            ' The Nothing check gives a section exactly one group even when it has several setting
            ' children.
            If TypeOf childSection Is FeatureSettingSectionBase AndAlso groupForCurrentFeature Is Nothing Then
                groupForCurrentFeature = New FeatureSettingGroupEditor(Me, section)
                _settingGroups.Add(groupForCurrentFeature)
            End If
            ' Recursion visits every child, setting sections included. For root children [A
            ' holding setting s1, s2], A's group is added while recursing into A, before root's
            ' group is created at s2, so nested groups can come before their ancestor's group in
            ' the list.
            ResolveGroupsAction(childSection)
        Next
    End Sub

    ''' <summary>
    ''' Gets or sets the <see cref="EditorPresenter"/>
    ''' </summary>
    Public ReadOnly Property ParentEditor As EditorPresenter
        Get
            Return _parentEditor
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the value of <see cref="Feature"/>
    ''' </summary>
    Public ReadOnly Property Feature As FeatureSection
        Get
            Return _feature
        End Get
    End Property

    ''' <summary>
    ''' Gets all setting groups. A group is created below e.g. <see cref="FeatureSection"/> or <see cref="ConditionSection"/> containing a collection of <see cref="FeatureSettingSection"/>'s
    ''' </summary>
    Public ReadOnly Property SettingGroups As IEnumerable(Of FeatureSettingGroupEditor)
        Get
            Return _settingGroups
        End Get
    End Property

    ''' <summary>
    ''' Gets the feature that contains the <see cref="FeatureSettingSection"/>'s.
    ''' </summary>
    Protected Overridable Function GetFeatureForFeatureSettings() As FeatureSection
        Return Feature
    End Function
End Class

''' <summary>
''' Groups features by owning <see cref="FeatureSection"/>
''' </summary>
Public Class FeatureSettingGroupEditor

    Private _parentEditor As FeatureSettingsEditor
    Private _feature As FeatureSection
    Private _settings As New List(Of PresenterBase)

    Friend Sub New(parentEditor As FeatureSettingsEditor, feature As FeatureSection)
        _feature = feature
        ' Must come before ResolveFeatures, which reads _parentEditor.ParentEditor to hand the
        ' top-level EditorPresenter to each value editor.
        _parentEditor = parentEditor
        ResolveFeatures()
    End Sub

    Public ReadOnly Property ParentEditor As FeatureSettingsEditor
        Get
            Return _parentEditor
        End Get
    End Property

    Private Sub ResolveFeatures()
        ' Only direct children become settings of this group; deeper setting sections belong to
        ' the groups built for their own parents.
        For Each section As FeatureSection In _feature.Children
            If TypeOf section Is FeatureSettingSectionBase Then
                _settings.Add(FeatureSettingValueEditor.Create(_parentEditor.ParentEditor, DirectCast(section, FeatureSettingSectionBase)))
            End If
        Next
    End Sub

    Public ReadOnly Property Header As String
        Get
            Return _feature.DisplayName
        End Get
    End Property

    Public ReadOnly Property Feature As FeatureSection
        Get
            Return _feature
        End Get
    End Property

    Public ReadOnly Property Settings As IEnumerable(Of PresenterBase)
        Get
            Return _settings
        End Get
    End Property
End Class

''' <summary>
''' Base class for generic value editors.
''' </summary>
Public Class FeatureSettingValueEditorBase
    Inherits PresenterBase

    Private _parentEditor As EditorPresenter
    Private _section As FeatureSettingSectionBase

    Protected Sub New(parentEditor As EditorPresenter, settingFeature As FeatureSettingSectionBase)
        ' parentEditor must not be Nothing, since its ServiceContainer is read before any field is
        ' set.
        MyBase.New(parentEditor.ServiceContainer)
        _section = settingFeature
        _parentEditor = parentEditor
    End Sub

    Public ReadOnly Property ParentEditor As EditorPresenter
        Get
            Return _parentEditor
        End Get
    End Property

    Public ReadOnly Property Section As FeatureSettingSectionBase
        Get
            Return _section
        End Get
    End Property

    Public ReadOnly Property ValueType As Type
        Get
            Return Section.ValueType
        End Get
    End Property

    Public ReadOnly Property Header As String
        Get
            Return Section.Name
        End Get
    End Property

    ''' <summary>
    ''' Derived editors return True to mark themselves as selecting a profile section.
    ''' </summary>
    Public Overridable ReadOnly Property IsProfileSectionSelector As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property ToolTip As String
        Get
            Return Section.Description
        End Get
    End Property

    ''' <summary>
    ''' Empty hook that derived value editors override to refresh their state.
    ''' </summary>
    Friend Overridable Sub UpdateState()

    End Sub
End Class

''' <summary>
''' Editor for setting of the provided generic type, e.g. <see cref="Boolean"/> or <see cref="StringOption"/>
''' </summary>
Public Class FeatureSettingValueEditor(Of T)
    Inherits FeatureSettingValueEditorBase

    ''' <summary>
    ''' Holds the non-generic editor this typed view was built from; its ParentEditor also becomes
    ''' this editor's parent.
    ''' </summary>
    Private _valueEditor As FeatureSettingValueEditor

    Public Sub New(valueEditor As FeatureSettingValueEditor, settingFeature As FeatureSettingSectionBase)
        MyBase.New(valueEditor.ParentEditor, settingFeature)
        _valueEditor = valueEditor
    End Sub

    Public ReadOnly Property ValueEditor As FeatureSettingValueEditor
        Get
            Return _valueEditor
        End Get
    End Property

    Public Overridable Property Value As T
        Get
            ' An unset value (null or empty string) reads as default(T), for example 0 for
            ' Integer, False for Boolean and Nothing for reference types.
            If String.IsNullOrEmpty(Section.Value) Then
                If GetType(T).IsValueType Then
                    Return Activator.CreateInstance(Of T)
                Else
                    Return Nothing
                End If
            End If

            Try
                ' Parsing uses the invariant culture so stored values don't depend on the user's
                ' locale. For T=Integer, "42" gives 42.
                Return CType(Convert.ChangeType(Section.Value, GetType(T), System.Globalization.CultureInfo.InvariantCulture), T)
            Catch ex As Exception
                ' A value that can't be converted, such as "abc" for Integer, reads as a freshly
                ' created T (0) instead of throwing to the view.
                Return Activator.CreateInstance(Of T)
            End Try
        End Get
        Set(value As T)
            ' Writing Nothing stores an empty string, which the getter reads back as the default
            ' above.
            If value Is Nothing Then
                Section.Value = String.Empty
            Else
                ' Formatting also uses the invariant culture, so True is stored as "True" and 1.5
                ' as "1.5", matching what the getter parses.
                Section.Value = CStr(Convert.ChangeType(value, GetType(String), System.Globalization.CultureInfo.InvariantCulture))
            End If
        End Set
    End Property
End Class


Public Class AttributeOverridesEditor
    Inherits PresenterBase

    Private _parentEditor As EditorPresenter
    Private _feature As ExternalFeatureSection
    Private _overrideGroups As New List(Of AttributeOverrideGroupEditor)

    Friend Sub New(parentEditor As EditorPresenter, feature As ExternalFeatureSection)
        MyBase.New(parentEditor.ServiceContainer)
        _feature = feature
        _parentEditor = parentEditor
        ResolveGroups()
    End Sub

    ''' <summary>
    ''' Groups the overrides into sections
    ''' </summary>
    Private Sub ResolveGroups()
        ' The dictionary only finds an existing group, while _overrideGroups keeps the groups in
        ' the order their targets are first seen. Overrides targeting [X, Y, X] give groups X (two
        ' overrides) and Y (one), in that order.
        Dim groups As New Dictionary(Of ProfileSection, AttributeOverrideGroupEditor)

        For Each item As ProfileSectionAttributeOverride In _feature.AttributeOverrides
            Dim presenter As AttributeOverrideGroupEditor
            If groups.ContainsKey(item.TargetSection) Then
                presenter = groups(item.TargetSection)
            Else
                presenter = New AttributeOverrideGroupEditor(Me, item.TargetSection)
                _overrideGroups.Add(presenter)
                groups.Add(item.TargetSection, presenter)
            End If
            presenter.AddOverride(item)
        Next
    End Sub

    Public ReadOnly Property ParentEditor As EditorPresenter
        Get
            Return _parentEditor
        End Get
    End Property

    Public ReadOnly Property Feature As ExternalFeatureSection
        Get
            Return _feature
        End Get
    End Property

    Public ReadOnly Property OverrideGroups As IEnumerable(Of AttributeOverrideGroupEditor)
        Get
            Return _overrideGroups
        End Get
    End Property


    ''' <summary>
    ''' Gets the feature that contains the <see cref="FeatureSettingSection"/>'s.
    ''' </summary>
    Protected Overridable Function GetFeatureForFeatureSettings() As FeatureSection
        Return Feature
    End Function

End Class

''' <summary>
''' Groups the attribute overrides.
''' </summary>
Public Class AttributeOverrideGroupEditor
    Inherits PresenterBase

    Private _parentEditor As AttributeOverridesEditor
    Private _targetSection As ProfileSection
    ''' <summary>
    ''' An observable collection, so removing an override through its reset command updates any
    ''' bound view.
    ''' </summary>
    Private _overrides As New ObservableCollection(Of AttributeOverridePresenter)

    Friend Sub New(parentEditor As AttributeOverridesEditor, target As ProfileSection)
        MyBase.New(parentEditor.ServiceContainer)
        _targetSection = target
        _parentEditor = parentEditor
    End Sub

    Public ReadOnly Property ParentEditor As AttributeOverridesEditor
        Get
            Return _parentEditor
        End Get
    End Property

    Public ReadOnly Property Header As String
        Get
            ' Relies on the target section's string form for the displayed name.
            Return String.Format("Properties overridden in {0}", _targetSection)
        End Get
    End Property

    Public ReadOnly Property TargetSection As ProfileSection
        Get
            Return _targetSection
        End Get
    End Property

    Public ReadOnly Property AttributeOverrides As IEnumerable(Of AttributeOverridePresenter)
        Get
            Return _overrides
        End Get
    End Property

    Public Sub AddOverride([override] As ProfileSectionAttributeOverride)
        ' Called by AttributeOverridesEditor while grouping; each override gets its own presenter
        ' with this group as parent.
        _overrides.Add(New AttributeOverridePresenter(Me, [override]))
    End Sub

    Public Sub RemoveOverride(attributeOverridePresenter As AttributeOverridePresenter)
        ' Called by an override presenter after it has removed itself from the model. The group
        ' stays in its parent's list even when it becomes empty.
        _overrides.Remove(attributeOverridePresenter)
    End Sub

End Class

Public Class AttributeOverridePresenter
    Inherits PresenterBase

    Private _parentEditor As AttributeOverrideGroupEditor
    Private _override As ProfileSectionAttributeOverride
    ''' <summary>
    ''' WithEvents is needed for the Handles clause below to receive the command's Executed event.
    ''' </summary>
    Private WithEvents _resetCommand As Global.SolbeLia.Library.SimpleCommand

    Friend Sub New(parentEditor As AttributeOverrideGroupEditor, [override] As ProfileSectionAttributeOverride)
        MyBase.New(parentEditor.ServiceContainer)
        _override = [override]
        _parentEditor = parentEditor
        ' Always executable, and no handler is passed in; executing it raises Executed, which is
        ' handled below.
        _resetCommand = New Global.SolbeLia.Library.SimpleCommand(parentEditor.ServiceContainer, Nothing) With {.CanExecute = True}
    End Sub

    Public ReadOnly Property ParentEditor As AttributeOverrideGroupEditor
        Get
            Return _parentEditor
        End Get
    End Property

    Public ReadOnly Property [Override] As ProfileSectionAttributeOverride
        Get
            Return _override
        End Get
    End Property

    Public ReadOnly Property ResetCommand As Global.SolbeLia.Library.SimpleCommand
        Get
            Return _resetCommand
        End Get
    End Property

    Private Sub _removeCommand_Executed(sender As Object, e As EventArgs) Handles _resetCommand.Executed
        ' The model is changed first, so if Remove throws, the presenter stays listed and the view
        ' still matches the model.
        _override.Remove()
        _parentEditor.RemoveOverride(Me)
    End Sub
End Class
