''' <summary>
''' Closes the list editor over TextFileSection and inherits all of its behaviour.
''' </summary>
Public Class TextFileListEditorPresenter
  Inherits ListEditorPresenter(Of ObveVik.TextFileSection)

End Class
