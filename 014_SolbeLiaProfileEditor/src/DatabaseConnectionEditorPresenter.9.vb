' Adds no members; all behavior comes from EditorPresenter closed over
' DatabaseConnectionSectionPresenter.
Imports SolbeLia.Library.Common
Imports SolbeLia.ObveVik

Public Class DatabaseConnectionEditorPresenter
    Inherits EditorPresenter(Of DatabaseConnectionSectionPresenter)

End Class
