' Editor for the not-empty rule with no fields of its own. It uses the generic base, whose
' HasAllowsEmptyValueProperty stays False.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class IsNotEmptyValidationEditorPresenter
    Inherits VariableValidationTypeEditorPresenter(Of IsNotEmptyValidationType)

    Public Sub New(type As IsNotEmptyValidationPresenter, parent As EditorPresenter)
        MyBase.New(type, parent)
    End Sub
    
End Class
