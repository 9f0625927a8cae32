''' <summary>
''' Editor presenter for a table item reference definition section, adding nothing to the generic
''' editor.
''' </summary>
Public Class TableItemReferenceEditorPresenter
  Inherits GenericEditorPresenter(Of TableItemReferenceDefinitionSectionPresenter)
  Friend Sub New(section As TableItemReferenceDefinitionSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub
End Class
