' Editor for a table item variable validation section, using the shared validation editor
' behaviour unchanged.
Imports SolbeLia.ObveVik


Public Class TableItemVariableValidationEditorPresenter
  Inherits VariableValidationEditorBase (Of TableItemVariableValidationSection)


  Friend Sub New(section As TableItemVariableValidationSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub

End Class
