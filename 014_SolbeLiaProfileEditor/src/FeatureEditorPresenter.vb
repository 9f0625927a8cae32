' Edits a feature section. It exposes a settings editor that is rebuilt from the section each time
' changes are reverted, along with a save-file command filtered to .cwfx files.
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Public Class FeatureEditorPresenter
    Inherits GenericEditorPresenter(Of FeatureSectionPresenter)

    Private _settings As FeatureSettingsEditor

    Friend Sub New(section As FeatureSectionPresenter, ByVal editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

    Public ReadOnly Property Settings As FeatureSettingsEditor
        Get
            Return _settings
        End Get
    End Property

    Protected Overrides Sub RevertChanges()
        MyBase.RevertChanges()
        _settings = New FeatureSettingsEditor(Me, SectionPresenter.Section)
    End Sub

    ''' <summary>
    ''' Field initializers run after the base constructor, so ServiceContainer is already set here.
    ''' </summary>
    Private WithEvents _browseForFeatureFileCommand As New SaveFileAsCommand(ServiceContainer, String.Empty, "ObveVik Feature Files (*.cwfx)|*.cwfx", False)

    Public ReadOnly Property BrowseForFeatureFileCommand As ICommandPresenter
        Get
            Return _browseForFeatureFileCommand
        End Get
    End Property

End Class
