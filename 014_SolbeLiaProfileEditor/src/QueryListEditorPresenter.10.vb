' Adds no members; all behavior comes from ListEditorPresenter closed over QueryListSection.
Imports SolbeLia.Library.Common
Imports SolbeLia.ObveVik

Public Class QueryListEditorPresenter
    Inherits ListEditorPresenter(Of QueryListSection)

End Class
