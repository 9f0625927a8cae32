''' <summary>
''' Closes the list editor over QueryListSection and inherits all of its behaviour.
''' </summary>
Public Class QueryListEditorPresenter
  Inherits ListEditorPresenter(Of SolbeLia.ObveVik.QueryListSection)

End Class
