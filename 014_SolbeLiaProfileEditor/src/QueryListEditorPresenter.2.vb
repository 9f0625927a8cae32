''' <summary>
''' Closes the list editor over QueryListSection and adds no members of its own.
''' </summary>
Public Class QueryListEditorPresenter
    Inherits ListEditorPresenter(Of ObveVik.QueryListSection)
End Class
