''' <summary>
''' Editor presenter for the export mode section, adding nothing beyond the generic editor base.
''' </summary>
Public Class ExportModeEditorPresenter
  Inherits EditorPresenter(Of ExportModeSectionPresenter)


  Friend Sub New(section As ExportModeSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)

  End Sub
End Class
