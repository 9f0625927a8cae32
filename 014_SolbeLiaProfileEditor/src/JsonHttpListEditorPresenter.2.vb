''' <summary>
''' Closes the list editor over JsonHttpListSection and adds no members of its own.
''' </summary>
Public Class JsonHttpListEditorPresenter
    Inherits ListEditorPresenter(Of ObveVik.JsonHttpListSection)
End Class
