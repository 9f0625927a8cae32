''' <summary>
''' Editor presenter for a group-box section, adding nothing to the element editor.
''' </summary>
Public Class GroupBoxEditorPresenter
  Inherits UserInterfaceElementEditorPresenter(Of ObveVik.GroupBoxSection)

  Public Sub New(section As GroupBoxSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub
End Class
