' Closes the generic list editor presenter over TextFileSection without adding behavior.
Imports SolbeLia.ObveVik

Public Class TextFileListEditorPresenter
  Inherits ListEditorPresenter(Of TextFileSection)

End Class
