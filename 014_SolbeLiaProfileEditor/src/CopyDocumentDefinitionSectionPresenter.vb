' Tree node for one copy-document definition: it is labelled with the section's Id, starts
' expanded, offers deletion in its context menu and opens a dedicated editor that receives the
' close callback.
Imports SolbeLia.ObveVik

Public Class CopyDocumentDefinitionSectionPresenter
  Inherits ProfileSectionPresenter(Of CopyDocumentDefinitionSection)

  Public Sub New(parent As ProfileSectionPresenter, section As CopyDocumentDefinitionSection)
    MyBase.New(parent, section)
    Header = section.Id
    IsExpanded = True
  End Sub

  Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
    Dim _contextMenu = MyBase.CreateContextMenu
    ' The delete item is appended after whatever items the base menu already holds.
    _contextMenu.Children.Add(New DeleteSectionContextMenuItem(_contextMenu))
    Return _contextMenu
  End Function

  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New CopyDocumentDefinitionEditorPresenter(Me, editorClosed)
  End Function

End Class
