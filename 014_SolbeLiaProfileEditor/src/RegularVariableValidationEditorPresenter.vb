' Editor for a regular variable validation section. It adds a delete command and hides the
' variable editor when the section is nested in a variable.
Imports SolbeLia.Library
Imports SolbeLia.ObveVik


Public Class RegularVariableValidationEditorPresenter
  Inherits VariableValidationEditorBase (Of VariableValidationSection)


  Friend Sub New(section As RegularVariableValidationSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub


  Public Overridable ReadOnly Property DeleteCommand As SolbeLia.Library.CommandPresenterBase
    Get
      Return New DeleteRegularVariableValidationTypeCommand(Me)
    End Get
  End Property


  Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
    ' When FindParent finds a VariableSection ancestor, the Variable property editor is excluded.
    ' Otherwise the base rules decide, and they also exclude it once a classification variable is
    ' set.
    If (editor.Property.PropertyInfo.Name = NameOf(VariableValidationSection.Variable) AndAlso SectionPresenter.Section.FindParent (Of VariableSection)() IsNot Nothing) Then
      Return False
    Else
      Return MyBase.IncludeEditor(editor)
    End If
  End Function
End Class
