' Wraps an ExactStringValidationType for the editor. One constructor builds the model from a
' VariableValidationSection and the other adopts a ready model. CreatePresenter hands back an
' ExactStringValidationEditorPresenter bound to this presenter and the given parent.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class ExactStringValidationPresenter
    Inherits VariableValidationTypePresenter(Of ExactStringValidationType)

    Friend Sub New(serviceContainer As IServiceContainer, s As VariableValidationSection)
        MyBase.New(serviceContainer, New ExactStringValidationType(s))
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, v As ExactStringValidationType)
        MyBase.New(serviceContainer, v)
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As IPresenter
        Return New ExactStringValidationEditorPresenter(Me, parent)
    End Function

End Class
