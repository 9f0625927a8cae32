' Passes the section presenter and close callback straight to the generic editor base, adding no
' behavior.
Imports SolbeLia.ObveVik

Public Class DataFolderEditorPresenter
  Inherits GenericEditorPresenter(Of DataFolderSectionPresenter)

  Friend Sub New(ByVal section As DataFolderSectionPresenter,
                 ByVal editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub

End Class
