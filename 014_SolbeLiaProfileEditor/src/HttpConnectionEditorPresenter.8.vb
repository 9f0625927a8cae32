' Editor for an HTTP connection section presenter; both constructor arguments pass straight to the
' base editor.
Imports SolbeLia.ObveVik

Public Class HttpConnectionEditorPresenter
    Inherits EditorPresenter(Of HttpConnectionSectionPresenter)

    Friend Sub New(section As HttpConnectionSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

End Class
