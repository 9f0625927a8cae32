' Editor presenter for EPDM hooks sections, relying entirely on the generic base.
Imports SolbeLia.ObveVik

Public Class EpdmHooksSectionEditorPresenter
    Inherits EditorPresenter(Of EpdmHooksSectionPresenter)

    Friend Sub New(ByVal section As EpdmHooksSectionPresenter, ByVal editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub
End Class
