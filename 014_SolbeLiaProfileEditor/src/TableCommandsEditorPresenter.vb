''' <summary>
''' Editor presenter for a table-commands section, adding nothing to the generic editor.
''' </summary>
Public Class TableCommandsEditorPresenter
  Inherits GenericEditorPresenter(Of TableCommandsSectionPresenter)
  Friend Sub New(section As TableCommandsSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub
End Class
