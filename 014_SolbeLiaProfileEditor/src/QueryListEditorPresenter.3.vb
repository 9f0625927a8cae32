' Closes ListEditorPresenter over QueryListSection, giving that list type an editor.
Imports SolbeLia.ObveVik

Public Class QueryListEditorPresenter
    Inherits ListEditorPresenter(Of QueryListSection)

End Class
