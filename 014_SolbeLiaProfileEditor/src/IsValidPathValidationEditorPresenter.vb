' Editor for the path rule. It uses the non-generic base, so it has no AllowEmptyValue, and its
' commit and revert are empty.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class IsValidPathValidationEditorPresenter
    Inherits VariableValidationTypeEditorPresenter

    Public Sub New(type As IsValidPathValidationPresenter, parent As EditorPresenter)
        MyBase.New(type, parent)
    End Sub

End Class
