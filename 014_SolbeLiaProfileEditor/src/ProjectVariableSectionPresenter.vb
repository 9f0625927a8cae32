' Presents a project variable section and can be built either from the profile editor mode
' presenter or from a service container. Its editor is a ProjectVariableSectionEditorPresenter,
' and its header is built entirely by the base class.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports SolbeLia.ObveVik


Public Class ProjectVariableSectionPresenter
  Inherits ProfileSectionPresenter (Of ProjectVariableSection)

  Public Sub New(profileEditorModePresenter As ProfileEditorModePresenter, section As ProjectVariableSection)
    MyBase.New(profileEditorModePresenter, section)
  End Sub

  Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As ProjectVariableSection)
    MyBase.New(serviceContainer, section)
  End Sub


  Friend Overrides Sub UpdateHeader()
    MyBase.UpdateHeader()
  End Sub

  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New ProjectVariableSectionEditorPresenter(Me, editorClosed)
  End Function
End Class
