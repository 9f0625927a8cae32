' Wraps an EndsWithValidationType for the editor. The Friend constructor builds the model from a
' VariableValidationSection and the Public one adopts an existing model. CreatePresenter returns
' an EndsWithValidationEditorPresenter tied to this presenter and the given parent.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class EndsWithValidationPresenter
    Inherits VariableValidationTypePresenter(Of EndsWithValidationType)

    Friend Sub New(serviceContainer As IServiceContainer, s As ObveVik.VariableValidationSection)
        MyBase.New(serviceContainer, New EndsWithValidationType(s))
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, v As EndsWithValidationType)
        MyBase.New(serviceContainer, v)
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As IPresenter
        Return New EndsWithValidationEditorPresenter(Me, parent)
    End Function

End Class
