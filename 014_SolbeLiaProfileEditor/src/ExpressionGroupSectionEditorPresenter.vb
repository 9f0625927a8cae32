''' <summary>
''' Editor presenter for an expression-group section, built on the shared user-interface element
''' editor.
''' </summary>
Public Class ExpressionGroupSectionEditorPresenter
  Inherits UserInterfaceElementEditorPresenter(Of ObveVik.ExpressionGroupSection)
  Public Sub New(section As ExpressionGroupSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub
End Class
