' Closes the generic ListEditorPresenter over QueryListSection and adds no members of its own.
Imports SolbeLia.ObveVik

Public Class QueryListEditorPresenter
    Inherits ListEditorPresenter(Of QueryListSection)

End Class
