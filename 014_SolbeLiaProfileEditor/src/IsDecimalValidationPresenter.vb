' Wraps an IsDecimalValidationType for the editor. The Friend constructor builds the model from a
' VariableValidationSection and the Public one takes an existing model. CreatePresenter returns a
' matching IsDecimalValidationEditorPresenter for the given parent.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class IsDecimalValidationPresenter
    Inherits VariableValidationTypePresenter(Of IsDecimalValidationType)

    Friend Sub New(serviceContainer As IServiceContainer, s As ObveVik.VariableValidationSection)
        MyBase.New(serviceContainer, New IsDecimalValidationType(s))
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, v As IsDecimalValidationType)
        MyBase.New(serviceContainer, v)
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As IPresenter
        Return New IsDecimalValidationEditorPresenter(Me, parent)
    End Function

End Class
