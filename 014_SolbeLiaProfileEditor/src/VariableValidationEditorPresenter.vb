' Edits a classification variable validation section by letting the user pick a validation type
' and then editing that type through a nested editor built from the chosen type presenter. The
' constructor loads the selectable types once and then calls RevertChanges, which rebuilds the
' chosen presenter and its editor from the section's stored Type. Choosing another presenter
' through ValidationTypePresenter replaces the nested editor and flags unsaved changes.
' CommitChanges first commits the nested editor and then writes its type back into the section.
' DeleteVariableValidationTypeCommand is enabled on construction and is tied to this editor.
Imports System.Reactive.Linq

Imports SolbeLia.Interfaces
Imports SolbeLia.Library
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Application
Imports SolbeLia.ObveVik

Public Class DeleteVariableValidationTypeCommand
  Inherits CommandPresenterBase
  Private _target As VariableValidationEditorPresenter

  Friend Sub New(target As VariableValidationEditorPresenter)

    MyBase.New(target.ServiceContainer, "Modes.ProfileEditorMode.ProfileSections.RootSection.VariablesSection.ValidationTypes.DeleteVariableValidationTypeCommand")
    _target = target

    CanExecute = True

  End Sub

  Protected Overrides Sub DoExecute(parameter As Object)
    MyBase.DoExecute(parameter)
  End Sub

End Class

Public Class VariableValidationEditorPresenter
  Inherits GenericEditorPresenter(Of ProfileSectionPresenter(Of ClassificationVariableValidationSection))

  Private _validationTypes As IEnumerable(Of VariableValidationTypePresenter)
  Private _validationType As VariableValidationType
  Private _validationTypePresenter As VariableValidationTypePresenter
  Private _validationTypeEditor As VariableValidationTypeEditorPresenter

  Friend Sub New(section As ProfileSectionPresenter(Of ClassificationVariableValidationSection), _
                 editorClosed As EditorClosedDelegate)

    MyBase.New(section, editorClosed)
    _validationTypes = VariableValidationTypePresenter.GetValidationTypes(ServiceContainer, section.Section)
    ' Reuses the revert path to build the initial presenter and editor from the section's stored
    ' type, so a fresh editor starts in the same state a revert would produce.
    RevertChanges()

  End Sub

  Public ReadOnly Property ValidationTypes As IEnumerable(Of VariableValidationTypePresenter)
    Get
      Return _validationTypes
    End Get
  End Property

  Public Property ValidationType As VariableValidationType
    Get
      Return _validationType
    End Get
    Set(value As VariableValidationType)
      _validationType = value
    End Set
  End Property

  Public Overridable ReadOnly Property DeleteCommand() As CommandPresenterBase
    Get
      ' Each read creates a new command instance.
      Return New DeleteVariableValidationTypeCommand(Me)
    End Get
  End Property

  Public Property ValidationTypePresenter As VariableValidationTypePresenter
    Get
      Return _validationTypePresenter
    End Get
    Set(value As VariableValidationTypePresenter)
      ' Reference comparison: assigning the presenter already selected does nothing, so no new
      ' editor is built and no change is flagged.
      If _validationTypePresenter IsNot value Then
        _validationTypePresenter = value
        If _validationTypePresenter Is Nothing Then
          _validationTypeEditor = Nothing
        Else
          ' The nested editor gets this editor as its parent. If CreatePresenter returns anything
          ' other than a VariableValidationTypeEditorPresenter, the CType throws
          ' InvalidCastException.
          _validationTypeEditor = CType(_validationTypePresenter.CreatePresenter(Me), VariableValidationTypeEditorPresenter)
        End If
        UserMadeChanges()
        OnPropertyChanged("ValidationTypePresenter")
        OnPropertyChanged("ValidationTypeEditor")
      End If
    End Set
  End Property

  Public ReadOnly Property ValidationTypeEditor As VariableValidationTypeEditorPresenter
    Get
      Return _validationTypeEditor
    End Get
  End Property

  Protected Overrides Sub CommitChanges()
    MyBase.CommitChanges()

    ' With no nested editor, nothing is written and the section keeps its previous Type.
    If _validationTypeEditor IsNot Nothing Then
      _validationTypeEditor.CommitChanges()
      ' Order matters: the nested editor commits its own changes before its presenter's validation
      ' type is copied into the section.
      SectionPresenter.Section.Type = _validationTypeEditor.ValidationTypePresenter.VariableValidationType
    End If

  End Sub

  Protected Overrides Sub RevertChanges()
    MyBase.RevertChanges()

    ' Unlike the setter, this assigns the fields directly, so UserMadeChanges is not called and a
    ' revert does not mark the editor as changed.
    _validationTypePresenter = VariableValidationTypePresenter.FromVariableValidation(ServiceContainer, SectionPresenter.Section.Type)
    _validationTypeEditor = CType(_validationTypePresenter.CreatePresenter(Me), VariableValidationTypeEditorPresenter)
    OnPropertyChanged("ValidationTypePresenter")
    OnPropertyChanged("ValidationTypeEditor")
  End Sub

End Class
