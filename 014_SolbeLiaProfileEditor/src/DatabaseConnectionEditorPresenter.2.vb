''' <summary>
''' Specializes the generic editor presenter for DatabaseConnectionSectionPresenter sections.
''' </summary>
Public Class DatabaseConnectionEditorPresenter
    Inherits GenericEditorPresenter(Of DatabaseConnectionSectionPresenter)

End Class
