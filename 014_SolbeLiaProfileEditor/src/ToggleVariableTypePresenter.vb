Imports SolbeLia.ObveVik

''' <summary>
''' Type presenter for toggle variables.
''' </summary>
Public Class ToggleVariableTypePresenter
    Inherits VariableTypePresenter(Of ToggleVariableTypeSection)

    Friend Sub New(s As VariableSectionPresenter)
        MyBase.New(s.ServiceContainer, New ToggleVariableTypeSection)
    End Sub

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, type As ToggleVariableTypeSection)
        MyBase.New(serviceContainer, type)
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As Interfaces.Application.IPresenter
        Return New ToggleVariableTypeEditorPresenter(Me, DirectCast(parent, VariableEditorPresenter))
    End Function

End Class
