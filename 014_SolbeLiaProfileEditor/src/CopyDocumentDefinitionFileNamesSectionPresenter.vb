' Tree node for a copy-document definition's file-names section, whose only addition is opening a
' dedicated editor.
Imports SolbeLia.ObveVik

Public Class CopyDocumentDefinitionFileNamesSectionPresenter
  Inherits ProfileSectionPresenter(Of CopyDocumentDefinitionFileNamesSection)

  Friend Sub New(parent As ProfileSectionPresenter, section As CopyDocumentDefinitionFileNamesSection)
    MyBase.New(parent, section)
  End Sub

  ''' <summary>
  ''' The advanced-settings flag is ignored, and the editor receives only this presenter and the
  ''' close callback.
  ''' </summary>
  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New CopyDocumentDefinitionFileNamesEditorPresenter(Me, editorClosed)
  End Function

End Class
