' Wraps a MaxLengthValidationType for the editor. The Friend constructor creates the model from a
' VariableValidationSection and the Public one takes a ready model. CreatePresenter returns a
' MaxLengthValidationEditorPresenter linked to this presenter and the given parent.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Xml

Public Class MaxLengthValidationPresenter
    Inherits VariableValidationTypePresenter(Of MaxLengthValidationType)

    Friend Sub New(serviceContainer As IServiceContainer, s As ObveVik.VariableValidationSection)
        MyBase.New(serviceContainer, New MaxLengthValidationType(s))
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, v As MaxLengthValidationType)
        MyBase.New(serviceContainer, v)
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As IPresenter
        Return New MaxLengthValidationEditorPresenter(Me, parent)
    End Function

End Class
