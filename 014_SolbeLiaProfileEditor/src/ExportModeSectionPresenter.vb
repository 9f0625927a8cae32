' Tree node for the export mode section, built on the mode-section base: it opens the export-mode
' editor with the close callback, and its context menu gains an item that adds a child export
' definition section.
Imports SolbeLia.ObveVik

Public Class ExportModeSectionPresenter
  Inherits ModeSectionPresenter(Of ExportModeSection)
  Friend Sub New(parent As ProfileSectionPresenter, section As ExportModeSection)
    MyBase.New(parent, section)
  End Sub

  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New ExportModeEditorPresenter(Me, editorClosed)
  End Function

  Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
    Dim _contextMenu = MyBase.CreateContextMenu
    _contextMenu.Children.Add(New AddChildSectionMenuItem(Of ExportDefinitionSection)(_contextMenu, LocalizationPath & ".AddDefinitionMenuItem"))
    Return _contextMenu
  End Function


End Class
