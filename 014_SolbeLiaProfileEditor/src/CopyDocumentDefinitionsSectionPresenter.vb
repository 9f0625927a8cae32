' Tree node for the collection of copy-document definitions: its context menu gains an item that
' creates a child definition section, and its editor is built from this presenter alone, without
' the close callback.
Imports SolbeLia.ObveVik

Public Class CopyDocumentDefinitionsSectionPresenter
  Inherits ProfileSectionPresenter(Of CopyDocumentDefinitionSection)

  Public Sub New(parent As ProfileSectionPresenter, section As CopyDocumentDefinitionSection)
    MyBase.New(parent, section)
  End Sub

  Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
    Dim _contextMenu = MyBase.CreateContextMenu
    _contextMenu.Children.Add(New AddChildSectionMenuItem(Of CopyDocumentDefinitionSection)(_contextMenu, LocalizationPath & ".AddCopyDocumentDefinitionMenuItem"))
    Return _contextMenu
  End Function

  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New CopyDocumentDefinitionsEditorPresenter(Me)
  End Function

End Class
