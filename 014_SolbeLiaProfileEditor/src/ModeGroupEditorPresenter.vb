' Binds the mode group section to the generic editor and leaves its behaviour unchanged.
Imports SolbeLia.ObveVik

Public Class ModeGroupEditorPresenter
  Inherits GenericEditorPresenter(Of ModeGroupSectionPresenter)

  Public Sub New(section As ModeGroupSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub
End Class
