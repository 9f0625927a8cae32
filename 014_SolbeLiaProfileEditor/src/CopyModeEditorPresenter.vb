''' <summary>
''' Hands its copy-mode section presenter and editor-closed callback straight to the generic mode
''' editor base, adding nothing else.
''' </summary>
Public Class CopyModeEditorPresenter
    Inherits ModeEditorPresenter(Of ObveVik.CopyModeSection)

    Friend Sub New(section As CopyModeSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

End Class
