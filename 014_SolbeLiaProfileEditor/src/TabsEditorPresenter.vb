''' <summary>
''' Editor presenter for a tabs section, adding nothing to the element editor.
''' </summary>
Public Class TabsEditorPresenter
  Inherits UserInterfaceElementEditorPresenter(Of ObveVik.TabsSection)

  Public Sub New(section As TabsSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub
End Class
