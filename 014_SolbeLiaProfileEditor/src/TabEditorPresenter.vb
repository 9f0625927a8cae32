''' <summary>
''' Editor presenter for a tab section, adding nothing to the element editor.
''' </summary>
Public Class TabEditorPresenter
  Inherits UserInterfaceElementEditorPresenter(Of ObveVik.TabSection)

  Public Sub New(section As TabSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub
End Class
