' Presents an item table section in the tree under its Name, with editing done by
' ItemTableEditorPresenter and all other behaviour inherited from TableSectionPresenter.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class ItemTableSectionPresenter
  Inherits TableSectionPresenter(Of ItemTableSection)

  Public Sub New(serviceContainer As IServiceContainer, section As SolbeLia.ObveVik.ItemTableSection)
    MyBase.New(serviceContainer, section)
  End Sub

#Region "Methods"

  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New ItemTableEditorPresenter(Me, editorClosed)
  End Function

  Friend Overrides Sub UpdateHeader()
    Header = Section.Name
  End Sub

#End Region

End Class
