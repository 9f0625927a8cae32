' Closes the generic list editor presenter over JsonHttpListSection without adding behavior.
Imports SolbeLia.ObveVik

Public Class JsonHttpListEditorPresenter
  Inherits ListEditorPresenter(Of JsonHttpListSection)

End Class
