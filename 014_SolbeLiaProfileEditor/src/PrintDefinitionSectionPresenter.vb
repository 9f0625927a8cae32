' Tree node for one print definition, labelled with the section's Id. It opens the
' print-definition editor with the close callback and appends a delete item to the base context
' menu.
Imports SolbeLia.ObveVik

Public Class PrintDefinitionSectionPresenter
  Inherits ProfileSectionPresenter(Of PrintDefinitionSection)


  Public Sub New(parent As ProfileSectionPresenter, section As PrintDefinitionSection)
    MyBase.New(parent, section)
    Header = section.Id
  End Sub

  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New PrintDefinitionEditorPresenter(Me, editorClosed)
  End Function

  Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
    Dim _contextMenu = MyBase.CreateContextMenu
    _contextMenu.Children.Add(New DeleteSectionContextMenuItem(_contextMenu))
    Return _contextMenu
  End Function

End Class
