' Presents a table item variable validation section. It opens a
' TableItemVariableValidationEditorPresenter as its editor and takes its header from the section's
' display name. Validation is inherited unchanged.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application


Public Class TableItemVariableValidationSectionPresenter
  Inherits ValidationBaseSectionPresenter (Of TableItemVariableValidationSection)

  Public Sub New(serviceContainer As IServiceContainer, section As TableItemVariableValidationSection)
    MyBase.New(serviceContainer, section)
  End Sub


  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New TableItemVariableValidationEditorPresenter(Me, editorClosed)
  End Function


  Friend Overrides Sub UpdateHeader()
    Header = Section.DisplayName
  End Sub

End Class
