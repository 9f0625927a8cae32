' Editor presenter for a connections section, adding nothing to the generic base.
Imports SolbeLia.ObveVik

Public Class ConnectionsEditorPresenter : Inherits EditorPresenter(Of ConnectionsSectionPresenter)

    Friend Sub New(ByVal section As ConnectionsSectionPresenter, ByVal editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub
End Class
