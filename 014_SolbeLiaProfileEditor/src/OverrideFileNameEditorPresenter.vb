' Binds the override file name section to the generic editor and leaves its behaviour unchanged.
Imports SolbeLia.ObveVik

Public Class OverrideFileNameEditorPresenter
  Inherits GenericEditorPresenter(Of OverrideFileNameSectionPresenter)

  Friend Sub New(section As OverrideFileNameSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub
End Class
