Imports SolbeLia.ObveVik

''' <summary>
''' Type presenter for label variables; a label has nothing to edit.
''' </summary>
Public Class LabelVariableTypePresenter
    Inherits VariableTypePresenter(Of LabelVariableTypeSection)

    Friend Sub New(s As VariableSectionPresenter)
        MyBase.New(s.ServiceContainer, New LabelVariableTypeSection)
    End Sub

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, type As LabelVariableTypeSection)
        MyBase.New(serviceContainer, type)
    End Sub

End Class
