' Editor for a number format section, passing its presenter and close callback to the generic
' base.
Imports SolbeLia.ObveVik

Public Class NumberFormatSectionEditorPresenter
    Inherits GenericEditorPresenter(Of NumberFormatSectionPresenter)

    Friend Sub New(profileSection As NumberFormatSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(profileSection, editorClosed)
    End Sub
End Class
