' Presenters for editing feature-setting sections and activity-argument sections, plus integer and
' double property editors. Each section editor rebuilds its value editor from the section through
' FeatureSettingValueEditor.Create after every commit or revert, then announces the change through
' PropertyChanged. The feature-setting editor also keeps the property named Value out of the
' generic property editors.
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.ProfileEditor.Settings

Public Class SetActivityArgumentFeatureSectionEditorPresenter
    Inherits GenericEditorPresenter(Of SetActivityArgumentFeatureSectionPresenter)

    ''' <summary>
    ''' Stays Nothing until the first commit or revert, since only those overrides assign it.
    ''' </summary>
    Private _valueEditor As FeatureSettingValueEditorBase

    Friend Sub New(section As SetActivityArgumentFeatureSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

    Public ReadOnly Property ValueEditor As FeatureSettingValueEditorBase
        Get
            Return _valueEditor
        End Get
    End Property

    ''' <summary>
    ''' The base commit runs first, so Create reads the section as it stands once the base has
    ''' finished. The string passed to PropertyChanged must match the ValueEditor property name for
    ''' bound views to refresh.
    ''' </summary>
    Protected Overrides Sub CommitChanges()
        MyBase.CommitChanges()
        _valueEditor = FeatureSettingValueEditor.Create(Me, SectionPresenter.Section)
        OnPropertyChanged(New PropertyChangedEventArgs("ValueEditor"))
    End Sub

    ''' <summary>
    ''' Follows the same order as CommitChanges, so a revert also replaces the value editor with a
    ''' fresh instance instead of keeping the old one.
    ''' </summary>
    Protected Overrides Sub RevertChanges()
        MyBase.RevertChanges()
        _valueEditor = FeatureSettingValueEditor.Create(Me, SectionPresenter.Section)
        OnPropertyChanged(New PropertyChangedEventArgs("ValueEditor"))
    End Sub

End Class

Public Class FeatureSettingEditorPresenter
    Inherits GenericEditorPresenter(Of FeatureSettingSectionPresenter)

    Private _valueEditor As FeatureSettingValueEditorBase

    Friend Sub New(section As FeatureSettingSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

    Public ReadOnly Property ValueEditor As FeatureSettingValueEditorBase
        Get
            Return _valueEditor
        End Get
    End Property

    ''' <summary>
    ''' Filters by the reflected property name, so only a property named exactly Value is dropped.
    ''' Every other editor falls through to the base rule.
    ''' </summary>
    Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
        If editor.Property.PropertyInfo.Name = "Value" Then
            Return False
        Else
            Return MyBase.IncludeEditor(editor)
        End If
    End Function

    ''' <summary>
    ''' Rebuilds ValueEditor after the base commit, in the same way as the activity-argument editor.
    ''' </summary>
    Protected Overrides Sub CommitChanges()
        MyBase.CommitChanges()
        _valueEditor = FeatureSettingValueEditor.Create(Me, SectionPresenter.Section)
        OnPropertyChanged(New PropertyChangedEventArgs("ValueEditor"))
    End Sub

    Protected Overrides Sub RevertChanges()
        MyBase.RevertChanges()
        _valueEditor = FeatureSettingValueEditor.Create(Me, SectionPresenter.Section)
        OnPropertyChanged(New PropertyChangedEventArgs("ValueEditor"))
    End Sub
End Class

''' <summary>
''' Integer property editor.
''' </summary>
Public Class ProfileSectionPropertyIntegerEditorPresenter
    Inherits ProfileSectionPropertyEditorPresenter(Of Integer)

    Friend Sub New(parent As EditorPresenter, name As String, weight As Integer)
        MyBase.New(parent, name, weight)
    End Sub

    Friend Sub New(parent As EditorPresenter, prop As TypedProfileSectionProperty(Of Integer), weight As Integer)
        MyBase.New(parent, prop, weight)
    End Sub

    ''' <summary>
    ''' Always False, so an integer property editor never reports that it can be linked.
    ''' </summary>
    Public Overrides ReadOnly Property CanBeLinked As Boolean
        Get
            Return False
        End Get
    End Property
End Class

''' <summary>
''' Double property editor.
''' </summary>
Public Class ProfileSectionPropertyDoubleEditorPresenter
    Inherits ProfileSectionPropertyEditorPresenter(Of Double)

    Friend Sub New(parent As EditorPresenter, name As String, weight As Integer)
        MyBase.New(parent, name, weight)
    End Sub

    Friend Sub New(parent As EditorPresenter, prop As TypedProfileSectionProperty(Of Double), weight As Integer)
        MyBase.New(parent, prop, weight)
    End Sub

    ''' <summary>
    ''' Always False, as for the integer editor.
    ''' </summary>
    Public Overrides ReadOnly Property CanBeLinked As Boolean
        Get
            Return False
        End Get
    End Property
End Class
