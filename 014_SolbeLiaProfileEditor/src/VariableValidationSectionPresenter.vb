' Wraps a ClassificationVariableValidationSection so it opens in the dedicated validation editor
' and uses the section's display name as its header.
Imports SolbeLia.Library.Common
Imports SolbeLia.ObveVik

Public Class VariableValidationSectionPresenter
  Inherits ProfileSectionPresenter(Of ClassificationVariableValidationSection)
  Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer,
                 section As ClassificationVariableValidationSection)
    MyBase.New(serviceContainer, section)
  End Sub
  ''' <summary>
  ''' hideAdvancedSettings is ignored; every call returns a fresh editor bound to this presenter.
  ''' </summary>
  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New VariableValidationEditorPresenter(Me, editorClosed)
  End Function
  Friend Overrides Sub UpdateHeader()
    Header = Section.DisplayName
  End Sub
End Class
