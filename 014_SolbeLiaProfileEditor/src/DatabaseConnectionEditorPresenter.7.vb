' Editor for a database connection section presenter; construction passes straight to the base
' editor.
Imports SolbeLia.ObveVik

Public Class DatabaseConnectionEditorPresenter
    Inherits EditorPresenter(Of DatabaseConnectionSectionPresenter)

    Friend Sub New(section As DatabaseConnectionSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

End Class
