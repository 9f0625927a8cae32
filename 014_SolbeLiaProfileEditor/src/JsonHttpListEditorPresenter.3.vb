' Closes ListEditorPresenter over JsonHttpListSection, giving that list type an editor.
Imports SolbeLia.ObveVik

Public Class JsonHttpListEditorPresenter
    Inherits ListEditorPresenter(Of JsonHttpListSection)

End Class
