' Presents a regular variable validation section. Its editor is a
' RegularVariableValidationEditorPresenter, its header is the section's display name, and
' validation adds an empty-value check to the base result.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik


Public Class RegularVariableValidationSectionPresenter
  Inherits ValidationBaseSectionPresenter (Of VariableValidationSection)

  Public Sub New(serviceContainer As IServiceContainer, section As VariableValidationSection)
    MyBase.New(serviceContainer, section)
  End Sub


  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New RegularVariableValidationEditorPresenter(Me, editorClosed)
  End Function


  Friend Overrides Sub UpdateHeader()
    Header = Section.DisplayName
  End Sub


  ''' <summary>
  ''' No error is raised for a missing variable here. Only an ExactStringValidationType whose Value
  ''' is Nothing or "" adds RuleValueNotDefinedError.
  ''' </summary>
  Protected Overrides Function DoValidate() As ValidationResultPresenter
    Dim result = MyBase.DoValidate()
    If (TypeOf (Section.Type) Is ExactStringValidationType AndAlso String.IsNullOrEmpty(DirectCast(Section.Type, ExactStringValidationType).Value)) Then
      result.TryAddError(New RuleValueNotDefinedError(ServiceContainer))
    End If

    Return result
  End Function

End Class
