''' <summary>
''' Editor presenter for a command section, adding nothing to the generic editor.
''' </summary>
Public Class CommandEditorPresenter
  Inherits GenericEditorPresenter(Of CommandSectionPresenter)
  Friend Sub New(section As CommandSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub
End Class
