' Adds no members; all behavior comes from EditorPresenter closed over
' HttpConnectionSectionPresenter.
Imports SolbeLia.Library.Common
Imports SolbeLia.ObveVik

Public Class HttpConnectionEditorPresenter
    Inherits EditorPresenter(Of HttpConnectionSectionPresenter)

End Class
