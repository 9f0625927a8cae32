' Uses the mode editor for print mode sections, so their Icon property gets the themed icon
' template.
Imports SolbeLia.ObveVik
Imports System.Windows
Imports System.Windows.Controls

Public Class PrintModeEditorPresenter
  Inherits ModeEditorPresenter(Of PrintModeSection)

  Friend Sub New(section As PrintModeSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub
End Class
