' Edits a file-based feature section, including built-in ones. Its settings and attribute-override
' sub-editors are recreated from the section by RevertChanges and announced through property
' change notifications. FileBasedFeatureSettingsEditor takes its settings from the section's
' ParsedFeature rather than from the section itself.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Public Class FileBasedFeatureEditorPresenter
    Inherits GenericEditorPresenter(Of FileBasedFeatureSectionPresenter)

    Private _settings As FeatureSettingsEditor

    Private _overrides As AttributeOverridesEditor

    Friend Sub New(section As FileBasedFeatureSectionPresenter, ByVal editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

    Public ReadOnly Property IsBuiltIn As Boolean
        Get
            Return TypeOf SectionPresenter.Section Is BuiltinFeatureSection
        End Get
    End Property

    Public ReadOnly Property Settings As FeatureSettingsEditor
        Get
            Return _settings
        End Get
    End Property

    Public ReadOnly Property AttributeOverrides As AttributeOverridesEditor
        Get
            Return _overrides
        End Get
    End Property

    Private WithEvents _browseForFeatureFileCommand As New BrowseForFileCommand(ServiceContainer, String.Empty, "ObveVik Feature Files (*.cwfx)|*.cwfx", True, False)

    Public ReadOnly Property BrowseForFeatureFileCommand As ICommandPresenter
        Get
            Return _browseForFeatureFileCommand
        End Get
    End Property

    Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
        ' For built-in features the FileName editor is left out; every other property follows the
        ' base rule.
        If TypeOf SectionPresenter.Section Is BuiltinFeatureSection AndAlso editor.Property.PropertyInfo.Name = "FileName" Then
            Return False
        Else
            Return MyBase.IncludeEditor(editor)
        End If
    End Function

    Protected Overrides Sub RevertChanges()
        MyBase.RevertChanges()

        ' Both sub-editors are replaced rather than updated, so each assignment is followed by a
        ' notification that lets bindings pick up the new instance.
        _settings = New FileBasedFeatureSettingsEditor(Me, SectionPresenter.Section)
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Settings"))

        _overrides = New AttributeOverridesEditor(Me, SectionPresenter.Section)
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("AttributeOverrides"))
    End Sub
End Class

Public Class FileBasedFeatureSettingsEditor
    Inherits FeatureSettingsEditor

    Friend Sub New(parentEditor As EditorPresenter, feature As FeatureSection)
        MyBase.New(parentEditor, feature)
    End Sub

    Protected Overrides Function GetFeatureForFeatureSettings() As FeatureSection
        ' DirectCast throws InvalidCastException unless Feature is a FileBasedFeatureSection, and
        ' the settings are then read from its ParsedFeature.
        Return DirectCast(Feature, FileBasedFeatureSection).ParsedFeature
    End Function
End Class
