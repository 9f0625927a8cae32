' Binds the database connection section presenter to the reflection-driven generic property
' editor.
Imports SolbeLia.Interfaces
Imports SolbeLia.Library.Common
Imports SolbeLia.ObveVik


Public Class DatabaseConnectionEditorPresenter
  Inherits GenericEditorPresenter(Of DatabaseConnectionSectionPresenter)

End Class
