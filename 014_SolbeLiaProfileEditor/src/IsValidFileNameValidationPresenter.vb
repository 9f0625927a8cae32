' Wraps an IsValidFileNameValidationType for the editor. The Friend constructor creates the model
' from a VariableValidationSection and the Public one adopts an existing model. CreatePresenter
' returns an IsValidFileNameValidationEditorPresenter for the given parent that holds this
' presenter.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Xml

Public Class IsValidFileNameValidationPresenter
    Inherits VariableValidationTypePresenter(Of IsValidFileNameValidationType)

    Friend Sub New(serviceContainer As IServiceContainer, s As ObveVik.VariableValidationSection)
        MyBase.New(serviceContainer, New IsValidFileNameValidationType(s))
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, v As IsValidFileNameValidationType)
        MyBase.New(serviceContainer, v)
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As IPresenter
        Return New IsValidFileNameValidationEditorPresenter(Me, parent)
    End Function

End Class
