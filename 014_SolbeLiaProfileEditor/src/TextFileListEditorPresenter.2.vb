''' <summary>
''' Closes the list editor over TextFileSection and adds no members of its own.
''' </summary>
Public Class TextFileListEditorPresenter
    Inherits ListEditorPresenter(Of ObveVik.TextFileSection)
End Class
