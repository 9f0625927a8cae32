' Presents a SharedActivitiesSection and overrides only the localization path. The path is built
' from the section's runtime type name, for example
' Modes.ProfileEditorMode.ProfileSections.SharedActivitiesSection.
Imports SolbeLia.ObveVik

Public Class SharedActivitiesSectionPresenter
    Inherits ProfileSectionPresenter(Of SharedActivitiesSection)

    Sub New(parent As ProfileSectionPresenter, section As SharedActivitiesSection)
        MyBase.New(parent, section)
    End Sub

    Protected Friend Overrides ReadOnly Property LocalizationPath As String
        Get
            Return $"Modes.ProfileEditorMode.ProfileSections.{Section.GetType().Name}"
        End Get
    End Property

End Class
