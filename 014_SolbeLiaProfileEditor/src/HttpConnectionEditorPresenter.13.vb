' Binds the generic EditorPresenter to HttpConnectionSectionPresenter and adds no members of its
' own.
Imports SolbeLia.ObveVik

Public Class HttpConnectionEditorPresenter
    Inherits EditorPresenter(Of HttpConnectionSectionPresenter)

End Class
