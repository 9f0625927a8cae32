' Wraps a list variable type for the profile editor and supplies ListVariableTypeEditorPresenter
' as its editor. One constructor starts from a new, empty section, and the other wraps an existing
' section.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class ListVariableTypePresenter
    Inherits VariableTypePresenter(Of ListVariableTypeSection)

    Friend Sub New(s As VariableSectionPresenter)
        MyBase.New(s.ServiceContainer, New ListVariableTypeSection)
    End Sub

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, type As ListVariableTypeSection)
        MyBase.New(serviceContainer, type)
    End Sub

    Friend Overrides Function CreatePresenter(parent As PresenterBase) As IPresenter
        Return New ListVariableTypeEditorPresenter(Me, parent)
    End Function

End Class
