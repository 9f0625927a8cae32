' Ties the generic mode editor to macro mode sections, passing constructor arguments straight to
' the base.
Imports SolbeLia.ObveVik


Public Class MacroModeEditorPresenter

  Inherits ModeEditorPresenter(Of MacroModeSection)

#Region " Constructor "

  Friend Sub New(section As MacroModeSectionPresenter, editorClosed As EditorClosedDelegate)

    MyBase.New(section, editorClosed)
  End Sub

#End Region

End Class
