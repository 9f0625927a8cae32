' Wraps an IsValidPathValidationType for the editor. One constructor builds the model from a
' VariableValidationSection and the other reuses a supplied model. CreatePresenter returns an
' IsValidPathValidationEditorPresenter that edits this rule under the given parent.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Xml

Public Class IsValidPathValidationPresenter
    Inherits VariableValidationTypePresenter(Of IsValidPathValidationType)

    Friend Sub New(serviceContainer As IServiceContainer, s As ObveVik.VariableValidationSection)
        MyBase.New(serviceContainer, New IsValidPathValidationType(s))
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, v As IsValidPathValidationType)
        MyBase.New(serviceContainer, v)
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As IPresenter
        Return New IsValidPathValidationEditorPresenter(Me, parent)
    End Function

End Class
