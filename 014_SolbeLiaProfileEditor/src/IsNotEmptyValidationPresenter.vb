' Presents the not-empty validation rule. The Friend constructor creates a new
' IsNotEmptyValidationType for a section, as GetValidationTypes does when listing choices. The
' public constructor wraps an existing rule, and CreatePresenter builds the rule's editor.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library


Public Class IsNotEmptyValidationPresenter
  Inherits VariableValidationTypePresenter (Of IsNotEmptyValidationType)

  Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, s As VariableValidationSection)
    MyBase.New(serviceContainer, New IsNotEmptyValidationType(s))
  End Sub

  Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, v As IsNotEmptyValidationType)
    MyBase.New(serviceContainer, v)
  End Sub

 
  Friend Overrides Function CreatePresenter(parent As PresenterBase) As IPresenter
    ' DirectCast throws InvalidCastException unless parent really is an EditorPresenter.
    Return New IsNotEmptyValidationEditorPresenter(Me, DirectCast(parent, EditorPresenter))
  End Function
End Class
