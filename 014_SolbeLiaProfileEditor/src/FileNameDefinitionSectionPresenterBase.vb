Imports SolbeLia.ObveVik

''' <summary>
''' Base of the file and directory name definitions: the header is the definition name.
''' </summary>
Public MustInherit Class FileNameDefinitionSectionPresenterBase
    Inherits ProfileSectionPresenter(Of FileNameDefinitionSectionBase)

    Protected Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As FileNameDefinitionSectionBase)
        MyBase.New(serviceContainer, section)
    End Sub

    Protected Sub New(modePresenter As ProfileEditorModePresenter, section As FileNameDefinitionSectionBase)
        MyBase.New(modePresenter, section)
    End Sub

End Class
