' List editor over TextFileSection, inheriting all behaviour from ListEditorPresenter.
Imports SolbeLia.ObveVik

Public Class TextFileListEditorPresenter
    Inherits ListEditorPresenter(Of TextFileSection)

End Class
