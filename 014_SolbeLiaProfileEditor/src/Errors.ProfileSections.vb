Imports SolbeLia.Interfaces.Application

''' <summary>
''' Errors keyed like those of Errors.vb: Modes.ProfileEditorMode.ProfileSections.Errors. followed by
''' the type name.
''' </summary>
Public Class ClassificationNotSelectedError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ClassificationNotSelectedError")
    End Sub
End Class

Public Class VaultNotSetError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.VaultNotSetError")
    End Sub
End Class

Public Class WindowWidthAndHeightHaveToBePositiveError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.WindowWidthAndHeightHaveToBePositiveError")
    End Sub
End Class
