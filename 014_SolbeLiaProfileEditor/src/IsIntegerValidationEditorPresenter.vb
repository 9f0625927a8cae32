' Editor for the integer rule, which has no settings of its own. Commit and revert just defer to
' the base class, which moves AllowEmptyValue between this editor and the model.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class IsIntegerValidationEditorPresenter
    Inherits AllowEmptyVariableValidationTypeEditorPresenter(Of IsIntegerValidationType)

    Public Sub New(type As IsIntegerValidationPresenter, parent As EditorPresenter)
        MyBase.New(type, parent)
    End Sub

    Friend Overrides Sub CommitChanges()
        MyBase.CommitChanges()
    End Sub

    Friend Overrides Sub RevertChanges()
        MyBase.RevertChanges()
    End Sub
End Class
