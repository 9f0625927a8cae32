' Binds the generic ListEditorPresenter to JsonHttpListSection and adds no members of its own.
Imports SolbeLia.ObveVik

Public Class JsonHttpListEditorPresenter
    Inherits ListEditorPresenter(Of JsonHttpListSection)

End Class
