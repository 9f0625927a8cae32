Imports SolbeLia.ObveVik

''' <summary>
''' Type presenter for number sequence variables.
''' </summary>
Public Class NumberSequenceVariableTypePresenter
    Inherits VariableTypePresenter(Of NumberSequenceVariableTypeSection)

    Friend Sub New(s As VariableSectionPresenter)
        MyBase.New(s.ServiceContainer, New NumberSequenceVariableTypeSection)
    End Sub

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, type As NumberSequenceVariableTypeSection)
        MyBase.New(serviceContainer, type)
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As Interfaces.Application.IPresenter
        Return New NumberSequenceVariableTypeEditorPresenter(Me, DirectCast(parent, VariableEditorPresenter))
    End Function

End Class
