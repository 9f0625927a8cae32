' Editor presenter for database connection sections, relying wholly on the generic editor base.
Imports SolbeLia.Library.Data
Imports SolbeLia.NumberGenerator

Public Class DatabaseConnectionEditorPresenter
    Inherits EditorPresenter(Of DatabaseConnectionSectionPresenter)


End Class
