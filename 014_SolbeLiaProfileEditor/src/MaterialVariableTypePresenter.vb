' Presenter for a material variable type section, constructed either with a new empty section or
' with an existing one, which creates a material-selector editor when asked for its presenter.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class MaterialVariableTypePresenter
    Inherits VariableTypePresenter(Of MaterialVariableTypeSection)

    Friend Sub New(s As VariableSectionPresenter)
        MyBase.New(s.ServiceContainer, New MaterialVariableTypeSection)
    End Sub
    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, type As MaterialVariableTypeSection)
        MyBase.New(serviceContainer, type)
    End Sub

    Friend Overrides Function CreatePresenter(parent As PresenterBase) As IPresenter
        Return New MaterialSelectorVariableTypeEditorPresenter(Me, DirectCast(parent, VariableEditorPresenter))
    End Function

End Class
