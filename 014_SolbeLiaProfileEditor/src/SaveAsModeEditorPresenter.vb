' Ties the generic mode editor to save-as mode sections, passing constructor arguments straight to
' the base.
Imports SolbeLia.ObveVik


Public Class SaveAsModeEditorPresenter

  Inherits ModeEditorPresenter(Of SaveAsModeSection)

#Region " Constructor "

  Friend Sub New(section As SaveAsModeSectionPresenter, editorClosed As EditorClosedDelegate)

    MyBase.New(section, editorClosed)
  End Sub

#End Region

End Class
