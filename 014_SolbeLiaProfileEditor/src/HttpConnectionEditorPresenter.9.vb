' Closes the generic EditorPresenter over HttpConnectionSectionPresenter and adds no members of
' its own.
Imports SolbeLia.ObveVik

Public Class HttpConnectionEditorPresenter
    Inherits EditorPresenter(Of HttpConnectionSectionPresenter)

End Class
