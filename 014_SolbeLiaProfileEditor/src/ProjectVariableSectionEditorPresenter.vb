' Generic editor for a project variable section that only forwards its section presenter and close
' callback to the base.
Imports SolbeLia.ObveVik


Public Class ProjectVariableSectionEditorPresenter
  Inherits GenericEditorPresenter (Of ProjectVariableSectionPresenter)


  Public Sub New(section As ProjectVariableSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub

End Class
