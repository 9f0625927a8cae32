' Ties the generic mode editor to make-independent mode sections, passing constructor arguments
' straight to the base.
Imports SolbeLia.ObveVik


Public Class MakeIndependentModeEditorPresenter

  Inherits ModeEditorPresenter(Of MakeIndependentModeSection)

#Region " Constructor "

  Friend Sub New(section As MakeIndependentModeSectionPresenter, editorClosed As EditorClosedDelegate)

    MyBase.New(section, editorClosed)
  End Sub

#End Region

End Class
