' Editor for a data column section, handing the section presenter and close callback to the
' generic base editor.
Imports SolbeLia.ObveVik

Public Class DataColumnEditorPresenter
    Inherits GenericEditorPresenter(Of ProfileSectionPresenter(Of DataColumnSection))

    Friend Sub New(profileSection As ProfileSectionPresenter(Of DataColumnSection), editorClosed As EditorClosedDelegate)
        MyBase.New(profileSection, editorClosed)
    End Sub
End Class
