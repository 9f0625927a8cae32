''' <summary>
''' Editor presenter for the user interface section, adding nothing to the generic editor.
''' </summary>
Public Class UserInterfaceEditorPresenter
  Inherits GenericEditorPresenter(Of UserInterfaceSectionPresenter)
  Friend Sub New(section As UserInterfaceSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub
End Class
