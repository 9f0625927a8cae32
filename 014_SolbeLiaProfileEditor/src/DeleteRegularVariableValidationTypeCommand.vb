''' <summary>
''' Command held by a regular validation editor, sharing its localization key with the
''' classification delete command. It is enabled as soon as it is built, and DoExecute only calls
''' the base implementation.
''' </summary>
Public Class DeleteRegularVariableValidationTypeCommand
  Inherits SolbeLia.Library.CommandPresenterBase

  Private _target As RegularVariableValidationEditorPresenter
  Friend Sub New(target As RegularVariableValidationEditorPresenter)
    MyBase.New(target.ServiceContainer, "Modes.ProfileEditorMode.ProfileSections.RootSection.VariablesSection.ValidationTypes.DeleteVariableValidationTypeCommand")
    _target = target
    CanExecute = True
  End Sub


  Protected Overrides Sub DoExecute(parameter As Object)
    MyBase.DoExecute(parameter)
  End Sub
End Class
