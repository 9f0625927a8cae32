' Adds no members; all behavior comes from ListEditorPresenter closed over TextFileSection.
Imports SolbeLia.Library.Common
Imports SolbeLia.ObveVik

Public Class TextFileListEditorPresenter
    Inherits ListEditorPresenter(Of TextFileSection)

End Class
