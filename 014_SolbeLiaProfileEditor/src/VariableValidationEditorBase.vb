' Shared editor for validation sections. It lists the validation rule choices, keeps the chosen
' rule's presenter plus a nested editor for that rule, and writes the choice back to the section
' on commit. The constructor builds the choices first and then reverts, so editing starts from the
' section's current Type.
Imports SolbeLia.Library
Imports SolbeLia.ObveVik


Public Class VariableValidationEditorBase (Of T As VariableValidationSection)
  Inherits GenericEditorPresenter (Of ProfileSectionPresenter (Of T))


  Friend Sub New(section As ProfileSectionPresenter (Of T), editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
    _validationTypes = VariableValidationTypePresenter.GetValidationTypes(ServiceContainer, section.Section)
    ' The section's Type must be a rule that FromVariableValidation recognises, since
    ' RevertChanges uses the returned presenter without a check.
    RevertChanges()
  End Sub

  Private _validationTypes As IEnumerable (Of VariableValidationTypePresenter)
  Public ReadOnly Property ValidationTypes As IEnumerable (Of VariableValidationTypePresenter)
    Get
      Return _validationTypes
    End Get

  End Property

  Private _validationType As VariableValidationType
  Public Property ValidationType As VariableValidationType
    Get
      Return _validationType
    End Get
    Set(value As VariableValidationType)
      _validationType = value
    End Set
  End Property


  Private _validationTypePresenter As VariableValidationTypePresenter
  Public Property ValidationTypePresenter As VariableValidationTypePresenter
    Get
      Return _validationTypePresenter
    End Get
    Set(value As VariableValidationTypePresenter)
      ' The comparison is by reference. Picking an entry from ValidationTypes makes a new nested
      ' editor over that entry's freshly created rule, which replaces the section's Type only on
      ' commit.
      If (_validationTypePresenter IsNot value) Then
        _validationTypePresenter = value
        If (_validationTypePresenter Is Nothing) Then
          _validationTypeEditor = Nothing
        Else
          _validationTypeEditor = _validationTypePresenter.CreatePresenter(Me)
        End If

        UserMadeChanges()
        OnPropertyChanged("ValidationTypePresenter")
        OnPropertyChanged("ValidationTypeEditor")
      End If
    End Set
  End Property

  Private _validationTypeEditor As VariableValidationTypeEditorPresenter
  Public ReadOnly Property ValidationTypeEditor As VariableValidationTypeEditorPresenter
    Get
      Return _validationTypeEditor
    End Get
  End Property


  Protected Overrides Sub CommitChanges()
    ' The nested editor first commits into its own rule, and then that rule is attached to the
    ' section, so the section receives the updated values. With no nested editor, the section's
    ' Type is left unchanged.
    If (_validationTypeEditor IsNot Nothing) Then
      _validationTypeEditor.CommitChanges()
      DirectCast(SectionPresenter.Section, VariableValidationSection).Type = _validationTypeEditor.ValidationTypePresenter.VariableValidationType
    End If

    MyBase.CommitChanges()
  End Sub


  Protected Overrides Sub RevertChanges()
    MyBase.RevertChanges()
    _validationTypePresenter = VariableValidationTypePresenter.FromVariableValidation(ServiceContainer, SectionPresenter.Section.Type)
    _validationTypeEditor = _validationTypePresenter.CreatePresenter(Me)
    _validationTypeEditor.RevertChanges()
    OnPropertyChanged("ValidationTypePresenter")
    OnPropertyChanged("ValidationTypeEditor")
  End Sub


  Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
    ' For example, an empty ClassificationVariable editor is hidden, and once
    ' ClassificationVariable is set the Variable editor is hidden instead. All other properties
    ' follow the base rules.
    If (editor.Property.PropertyInfo.Name = NameOf(VariableValidationSection.ClassificationVariable) AndAlso String.IsNullOrEmpty(editor.Value)) Then
      Return False
    ElseIf (editor.Property.PropertyInfo.Name = NameOf(VariableValidationSection.Variable) AndAlso
        SectionPresenter.Section.ClassificationVariable IsNot Nothing) Then
      Return False
    Else
      Return MyBase.IncludeEditor(editor)
    End If
  End Function
End Class
