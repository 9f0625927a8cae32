' Tree node for one export definition: it is labelled with the section's Id, opens a dedicated
' editor that receives the close callback and adds a delete item after the base context-menu
' entries.
Imports SolbeLia.ObveVik

Public Class ExportDefinitionSectionPresenter
  Inherits ProfileSectionPresenter(Of ExportDefinitionSection)


  Public Sub New(parent As ProfileSectionPresenter, section As ExportDefinitionSection)
    MyBase.New(parent, section)
    Header = section.Id
  End Sub


  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New ExportDefinitionEditorPresenter(Me, editorClosed)
  End Function

  Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
    Dim _contextMenu = MyBase.CreateContextMenu
    _contextMenu.Children.Add(New DeleteSectionContextMenuItem(_contextMenu))
    Return _contextMenu
  End Function

End Class
