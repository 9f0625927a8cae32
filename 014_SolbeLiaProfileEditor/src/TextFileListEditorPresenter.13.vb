' Binds the generic ListEditorPresenter to TextFileSection and adds no members of its own.
Imports SolbeLia.ObveVik

Public Class TextFileListEditorPresenter
    Inherits ListEditorPresenter(Of TextFileSection)

End Class
