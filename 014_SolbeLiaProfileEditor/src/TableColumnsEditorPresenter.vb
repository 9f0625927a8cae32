''' <summary>
''' Editor presenter for a table-columns section, adding nothing to the generic editor.
''' </summary>
Public Class TableColumnsEditorPresenter
  Inherits GenericEditorPresenter(Of TableColumnsSectionPresenter)
  Friend Sub New(section As TableColumnsSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub
End Class
