Imports SolbeLia.ObveVik

''' <summary>
''' Type presenter for selector variables.
''' </summary>
Public Class SelectorVariableTypePresenter
    Inherits VariableTypePresenter(Of SelectorVariableTypeSection)

    Friend Sub New(s As VariableSectionPresenter)
        MyBase.New(s.ServiceContainer, New SelectorVariableTypeSection)
    End Sub

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, type As SelectorVariableTypeSection)
        MyBase.New(serviceContainer, type)
    End Sub

End Class
