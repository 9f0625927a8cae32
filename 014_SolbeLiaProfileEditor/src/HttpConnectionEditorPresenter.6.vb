' Binds the HTTP connection section presenter to the reflection-driven generic property editor.
Imports SolbeLia.ObveVik

Public Class HttpConnectionEditorPresenter
  Inherits GenericEditorPresenter(Of HttpConnectionSectionPresenter)

End Class
