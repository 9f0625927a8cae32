''' <summary>
''' Closes the generic property editor over DatabaseConnectionSectionPresenter and adds no members
''' of its own.
''' </summary>
Public Class DatabaseConnectionEditorPresenter
    Inherits GenericEditorPresenter(Of DatabaseConnectionSectionPresenter)
End Class
