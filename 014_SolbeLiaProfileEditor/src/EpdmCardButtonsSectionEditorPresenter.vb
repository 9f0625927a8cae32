' Editor presenter for EPDM card-buttons sections, relying entirely on the generic base.
Imports SolbeLia.ObveVik

Public Class EpdmCardButtonsSectionEditorPresenter : Inherits EditorPresenter(Of EpdmCardButtonsSectionPresenter)

    Friend Sub New(ByVal section As EpdmCardButtonsSectionPresenter, ByVal editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub
End Class
