' Editor for the file-name rule. It derives from the non-generic base, so it has no
' AllowEmptyValue, and its commit and revert do nothing.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class IsValidFileNameValidationEditorPresenter
    Inherits VariableValidationTypeEditorPresenter

    Public Sub New(type As IsValidFileNameValidationPresenter, parent As EditorPresenter)
        MyBase.New(type, parent)
    End Sub

End Class
