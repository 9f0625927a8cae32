' Closes ListEditorPresenter over QueryListSection; this declaration adds no members of its own.
Imports SolbeLia.ObveVik

Public Class QueryListEditorPresenter
    Inherits ListEditorPresenter(Of QueryListSection)

End Class
