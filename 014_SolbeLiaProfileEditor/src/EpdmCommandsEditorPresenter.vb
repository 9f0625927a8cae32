' Editor presenter for EPDM commands sections, relying entirely on the generic base.
Imports SolbeLia.ObveVik

Public Class EpdmCommandsEditorPresenter : Inherits EditorPresenter(Of EpdmCommandsSectionPresenter)

    Friend Sub New(ByVal section As EpdmCommandsSectionPresenter, ByVal editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub
End Class
