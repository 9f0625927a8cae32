''' <summary>
''' Editor presenter for database connection sections, built on GenericEditorPresenter.
''' </summary>
Public Class DatabaseConnectionEditorPresenter

    Inherits GenericEditorPresenter(Of DatabaseConnectionSectionPresenter)

End Class
