' Presents a dimension link variable type section. One constructor starts from a new section and
' uses the section presenter's service container; the other wraps an existing section.
' CreatePresenter builds a DimensionLinkVariableTypeEditorPresenter under a parent that must be a
' VariableEditorPresenter, or the cast throws.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class DimensionLinkVariableTypePresenter
    Inherits VariableTypePresenter(Of DimensionLinkVariableTypeSection)

    Friend Sub New(s As VariableSectionPresenter)
        MyBase.New(s.ServiceContainer, New DimensionLinkVariableTypeSection)
    End Sub
    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, type As DimensionLinkVariableTypeSection)
        MyBase.New(serviceContainer, type)
    End Sub

    Friend Overrides Function CreatePresenter(parent As PresenterBase) As IPresenter
        Return New DimensionLinkVariableTypeEditorPresenter(Me, DirectCast(parent, VariableEditorPresenter))
    End Function

End Class
