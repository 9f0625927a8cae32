Imports SolbeLia.ObveVik


''' <summary>
''' List editor for XML file sections.
''' </summary>
Public Class XmlFileListEditorPresenter

  Inherits ListEditorPresenter(Of XmlFileSection)

#Region " Constructor "

  Friend Sub New(section As XmlFileSectionPresenter, editorClosed As EditorClosedDelegate)

    MyBase.New(section, editorClosed)
  End Sub

#End Region

  ''' <summary>
  ''' The table is read from the file before it is shown; a file that cannot be read leaves the
  ''' editor invalid with the error's text.
  ''' </summary>
  Protected Overrides Sub ReadTable()
    Try
      ErrorMessage = String.Empty
      SectionPresenter.Section.SynchronizeTable(Threading.CancellationToken.None, Nothing)
      IsValid = True
    Catch ex As Exception
      ErrorMessage = ex.Message
      IsValid = False
    End Try
    MyBase.ReadTable()
  End Sub

End Class
