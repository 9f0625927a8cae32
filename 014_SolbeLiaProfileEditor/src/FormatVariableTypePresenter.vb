''' <summary>
''' Wraps a FormatVariableTypeSection as a variable-type presenter, either a new empty section that
''' borrows the section presenter's service container or a given one. When asked for an editor, it
''' builds a FormatVariableTypeEditorPresenter bound to itself, so the parent must be a
''' VariableEditorPresenter or the DirectCast throws.
''' </summary>
Public Class FormatVariableTypePresenter
	Inherits VariableTypePresenter(Of SolbeLia.ObveVik.FormatVariableTypeSection)

#Region " Constructor "

	Friend Sub New(ByVal s As VariableSectionPresenter)
		MyBase.New(s.ServiceContainer, New SolbeLia.ObveVik.FormatVariableTypeSection())
	End Sub

	Friend Sub New(ByVal serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, ByVal type As SolbeLia.ObveVik.FormatVariableTypeSection)
		MyBase.New(serviceContainer, type)
	End Sub

#End Region

#Region " Methods "

	Friend Overrides Function CreatePresenter(ByVal parent As SolbeLia.Library.PresenterBase) As SolbeLia.Interfaces.Application.IPresenter
		Return New FormatVariableTypeEditorPresenter(Me, DirectCast(parent, VariableEditorPresenter))
	End Function

#End Region
End Class
