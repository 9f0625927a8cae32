' Binds the copy-profile columns section to the generic editor and adds no behaviour of its own.
Imports SolbeLia.ObveVik

Public Class CopyProfileColumnsEditorPresenter
  Inherits GenericEditorPresenter(Of CopyProfileColumnsSectionPresenter)

  Friend Sub New(section As CopyProfileColumnsSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub
End Class
