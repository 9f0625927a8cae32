' Closes the generic EditorPresenter over DatabaseConnectionSectionPresenter and adds no members
' of its own.
Imports SolbeLia.ObveVik

Public Class DatabaseConnectionEditorPresenter
    Inherits EditorPresenter(Of DatabaseConnectionSectionPresenter)

End Class
