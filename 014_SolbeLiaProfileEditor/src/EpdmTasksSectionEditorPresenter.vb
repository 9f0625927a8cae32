' Editor presenter for EPDM tasks sections, relying entirely on the generic base.
Imports SolbeLia.ObveVik

Public Class EpdmTasksSectionEditorPresenter : Inherits EditorPresenter(Of EpdmTasksSectionPresenter)

    Friend Sub New(ByVal section As EpdmTasksSectionPresenter, ByVal editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub
End Class
