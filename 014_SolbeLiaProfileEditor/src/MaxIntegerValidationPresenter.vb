' Wraps a MaxIntegerValidationType for the editor. The Friend constructor builds the model from a
' VariableValidationSection and the Public one accepts an existing model. CreatePresenter returns
' a MaxIntegerValidationEditorPresenter bound to this presenter and the given parent.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class MaxIntegerValidationPresenter
    Inherits VariableValidationTypePresenter(Of MaxIntegerValidationType)

    Friend Sub New(serviceContainer As IServiceContainer, s As ObveVik.VariableValidationSection)
        MyBase.New(serviceContainer, New MaxIntegerValidationType(s))
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, v As MaxIntegerValidationType)
        MyBase.New(serviceContainer, v)
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As IPresenter
        Return New MaxIntegerValidationEditorPresenter(Me, parent)
    End Function

End Class
