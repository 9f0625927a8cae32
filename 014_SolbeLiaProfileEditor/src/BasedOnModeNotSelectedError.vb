''' <summary>
''' Gives its base error presenter a fixed translation key for the based-on-mode-not-selected
''' message, and adds nothing more.
''' </summary>
Public Class BasedOnModeNotSelectedError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(ByVal serviceContainer As Interfaces.Application.IServiceContainer)

        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.BasedOnModeNotSelectedError")

    End Sub

End Class
