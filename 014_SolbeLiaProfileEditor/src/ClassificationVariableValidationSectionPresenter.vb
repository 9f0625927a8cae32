' Presents a classification variable validation section. It opens a
' ClassificationVariableValidationEditorPresenter as its editor and uses the section's display
' name as its header. Validation adds two checks to the base result.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik


Public Class ClassificationVariableValidationSectionPresenter
  Inherits ValidationBaseSectionPresenter (Of ClassificationVariableValidationSection)

  Public Sub New(serviceContainer As IServiceContainer, section As ClassificationVariableValidationSection)
    MyBase.New(serviceContainer, section)
  End Sub


  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New ClassificationVariableValidationEditorPresenter(Me, editorClosed)
  End Function


  Friend Overrides Sub UpdateHeader()
    Header = Section.DisplayName
  End Sub


  ''' <summary>
  ''' Both checks run independently on the base result, so one section can report both a missing
  ''' variable and an empty exact-string value. A Nothing Type fails the TypeOf test and adds no
  ''' error.
  ''' </summary>
  Protected Overrides Function DoValidate() As ValidationResultPresenter
    Dim result = MyBase.DoValidate()
    If (Section.Variable Is Nothing) Then
      result.TryAddError(New ReferencedVariableNotSelectedError(ServiceContainer))
    End If

    If (TypeOf (Section.Type) Is ExactStringValidationType AndAlso String.IsNullOrEmpty(DirectCast(Section.Type, ExactStringValidationType).Value)) Then
      result.TryAddError(New RuleValueNotDefinedError(ServiceContainer))
    End If

    Return result
  End Function
End Class
