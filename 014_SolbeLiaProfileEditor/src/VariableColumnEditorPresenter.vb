''' <summary>
''' Declares an empty class with no members or base type of its own.
''' </summary>
Public Class VariableColumnEditorPresenter

End Class
