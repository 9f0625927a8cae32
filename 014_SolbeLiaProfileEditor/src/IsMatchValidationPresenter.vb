' Wraps an IsMatchValidationType for the editor. The Friend constructor derives the model from a
' VariableValidationSection and the Public one accepts an existing model. CreatePresenter returns
' an IsMatchValidationEditorPresenter linked to this presenter and the given parent.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class IsMatchValidationPresenter
    Inherits VariableValidationTypePresenter(Of IsMatchValidationType)

    Friend Sub New(serviceContainer As IServiceContainer, s As ObveVik.VariableValidationSection)
        MyBase.New(serviceContainer, New IsMatchValidationType(s))
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, v As IsMatchValidationType)
        MyBase.New(serviceContainer, v)
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As IPresenter
        Return New IsMatchValidationEditorPresenter(Me, parent)
    End Function
End Class
