''' <summary>
''' Base editor for user interface element sections, typed by the element section it edits.
''' </summary>
Public MustInherit Class UserInterfaceElementEditorPresenter(Of T As ObveVik.UserInterfaceElementSection)
  Inherits GenericEditorPresenter(Of ProfileSectionPresenter(Of T))

  Protected Sub New(section As ProfileSectionPresenter(Of T), editorClosed As ObveVik.EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub

End Class
