' Wraps a StartsWithValidationType for the editor. The Friend constructor builds the model from a
' VariableValidationSection and the Public one takes an existing model. CreatePresenter returns a
' StartsWithValidationEditorPresenter bound to this presenter and the given parent.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class StartsWithValidationPresenter
    Inherits VariableValidationTypePresenter(Of StartsWithValidationType)

    Friend Sub New(serviceContainer As IServiceContainer, s As ObveVik.VariableValidationSection)
        MyBase.New(serviceContainer, New StartsWithValidationType(s))
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, v As StartsWithValidationType)
        MyBase.New(serviceContainer, v)
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As IPresenter
        Return New StartsWithValidationEditorPresenter(Me, parent)
    End Function

End Class
