''' <summary>
''' Editor presenter for the table item definitions section; its commit and revert only defer to the
''' generic editor.
''' </summary>
Public Class TableItemDefinitionsEditorPresenter
  Inherits GenericEditorPresenter(Of TableItemDefinitionsSectionPresenter)
  Friend Sub New(section As TableItemDefinitionsSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub
  Protected Overrides Sub CommitChanges()
    MyBase.CommitChanges()
  End Sub

  Protected Overrides Sub RevertChanges()
    MyBase.RevertChanges()
  End Sub

End Class
