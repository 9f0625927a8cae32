' Presents a ModeActivitiesSection and overrides only the localization path. The path is built
' from the section's runtime type name, for example
' Modes.ProfileEditorMode.ProfileSections.ModeActivitiesSection.
Imports SolbeLia.ObveVik

Public Class ModeActivitiesSectionPresenter
    Inherits ProfileSectionPresenter(Of ModeActivitiesSection)

    Sub New(parent As ProfileSectionPresenter, section As ModeActivitiesSection)
        MyBase.New(parent, section)
    End Sub

    Protected Friend Overrides ReadOnly Property LocalizationPath As String
        Get
            Return $"Modes.ProfileEditorMode.ProfileSections.{Section.GetType().Name}"
        End Get
    End Property

End Class
