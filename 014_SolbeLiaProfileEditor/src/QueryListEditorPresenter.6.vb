' Closes the generic list editor presenter over QueryListSection without adding behavior.
Imports SolbeLia.ObveVik

Public Class QueryListEditorPresenter
  Inherits ListEditorPresenter(Of QueryListSection)

End Class
