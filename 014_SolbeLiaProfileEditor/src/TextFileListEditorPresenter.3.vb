' Closes ListEditorPresenter over TextFileSection, giving that section type an editor.
Imports SolbeLia.ObveVik

Public Class TextFileListEditorPresenter
    Inherits ListEditorPresenter(Of TextFileSection)

End Class
