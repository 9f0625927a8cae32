' List editor presenter specialised for TextFileSection items via ListEditorPresenter.
Imports SolbeLia.ObveVik

Public Class TextFileListEditorPresenter

    Inherits ListEditorPresenter(Of TextFileSection)

End Class
