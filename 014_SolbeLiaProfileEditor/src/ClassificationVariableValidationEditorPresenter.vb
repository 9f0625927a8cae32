' Editor for one classification variable validation section. It is built only by its section
' presenter and offers a delete command tied to itself.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.ObveVik


Public Class ClassificationVariableValidationEditorPresenter
  Inherits VariableValidationEditorBase (Of ClassificationVariableValidationSection)


  Friend Sub New(section As ClassificationVariableValidationSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub


  ''' <summary>
  ''' Each read builds a new command instance, so two reads never return the same object.
  ''' </summary>
  Public Overridable ReadOnly Property DeleteCommand As SolbeLia.Library.CommandPresenterBase
    Get
      Return New DeleteClassificationVariableValidationTypeCommand(Me)
    End Get
  End Property
End Class
