Imports SolbeLia.ObveVik


''' <summary>
''' List editor for XML file sections. All behaviour comes from ListEditorPresenter.
''' </summary>
Public Class XmlFileListEditorPresenter

  Inherits ListEditorPresenter(Of XmlFileSection)

#Region " Constructor "

  Friend Sub New(section As XmlFileSectionPresenter, editorClosed As EditorClosedDelegate)

    MyBase.New(section, editorClosed)
  End Sub

#End Region

End Class
