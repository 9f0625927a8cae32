' List editor for text file sections, using only the generic list editor.
Imports SolbeLia.ObveVik

Public Class TextFileListEditorPresenter
    Inherits ListEditorPresenter(Of TextFileSection)


End Class
