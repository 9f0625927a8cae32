' Closes the list editor over JsonHttpListSection and inherits all of its behaviour.
Imports SolbeLia.ObveVik
Public Class JsonHttpListEditorPresenter
  Inherits ListEditorPresenter(Of JsonHttpListSection)

End Class
