' Presents one numeric rule for editing. The constructor wires a variable picker, loads the
' operator list and the current operator, then builds the header. Every setter writes into the
' rule section, rebuilds the header and tells the classification editor that the user changed
' something.
Imports SolbeLia.ObveVik
Imports Library=SolbeLia.Library

Public Class NumericRulePresenter
  Inherits RulePresenter(Of NumericRuleSection)

  Private _selectedVariable As SelectedSectionProperty(Of VariableSection)
  Private _ruleOperators As IEnumerable(Of NumericRuleOperator)
  Private _ruleOperator As NumericRuleOperator

  Friend Sub New(section As ClassificationEditorPresenter, rule As NumericRuleSection)
    MyBase.New(section, "Modes.ProfileEditorMode.ProfileSections.ByType.ClassificationSection.Rules.NumericRule", rule)

    ' Must run before UpdateHeader below, which reads the picker's current value.
    CreateSelectedVariableProperty()

    _ruleOperators = NumericRuleOperator.AllOperators(ServiceContainer)
    _ruleOperator = NumericRuleOperator.FromEnum(rule.Operator)

    UpdateHeader()
  End Sub

  Public ReadOnly Property SelectedVariable As SelectedSectionProperty(Of VariableSection)
    Get
      Return _selectedVariable
    End Get
  End Property

  Public ReadOnly Property RuleOperators As IEnumerable(Of NumericRuleOperator)
    Get
      Return _ruleOperators
    End Get
  End Property

  Public Property RuleOperator As NumericRuleOperator
    Get
      Return _ruleOperator
    End Get
    Set(value As NumericRuleOperator)
      ' Compared by reference, so only picking a different operator instance updates the rule.
      If _ruleOperator IsNot value Then
        _ruleOperator = value
        Rule.Operator = _ruleOperator.Value
        UpdateHeader()
        ClassificationEditor.UserMadeChanges()
      End If
    End Set
  End Property

  Public Property Value As String
    Get
      Return Rule.Value
    End Get
    Set(value As String)
      ' There is no equality check, so assigning the same text again still reports a change.
      Rule.Value = value
      UpdateHeader()
      ClassificationEditor.UserMadeChanges()
    End Set
  End Property

  Private Sub CreateSelectedVariableProperty()
    ' Picking a variable stores it in the rule. Candidates come from the variables the owning
    ' classification section references, and the current pick is matched by the rule variable's
    ' Id, or by an empty string when none is set. Each section is wrapped in a SelectedVariable
    ' for display.
    _selectedVariable = New SelectedSectionProperty(Of VariableSection)(
      ServiceContainer,
      Sub()
        Rule.Variable = SelectedVariable.SelectedSection
        UpdateHeader()
        ClassificationEditor.UserMadeChanges()
      End Sub,
      AddressOf ClassificationEditor.ProfileEditorModePresenter.RequestEditorForNewSection,
      Function() CType(ClassificationEditor.SectionPresenter.Section, ClassificationSection).ResolveReferencedVariables(),
      Nothing,
      Function() If(Rule.Variable Is Nothing, String.Empty, Rule.Variable.Id),
      Function(s) False,
      Nothing,
      Function(s) New SelectedVariable(ServiceContainer, s),
      Nothing,
      Nothing)

    _selectedVariable.CreateSections()
  End Sub

  Protected Overrides Sub UpdateHeader()

    Dim selectedVariable As SelectedVariable = TryCast(_selectedVariable.Value, SelectedVariable)
    Dim strVariable As String
    If selectedVariable Is Nothing Then
      strVariable = "(?)"
    Else
      strVariable = selectedVariable.Header
    End If

    Dim strUseParent As String = ""

    If Rule.UseParent Then
      strUseParent = "of logical parent "
    End If

    ' With no variable, UseParent on and value 5, this gives "Variable (?) of logical parent "
    ' followed by the operator label and " 5". strUseParent carries its own trailing space, so
    ' nothing doubles when it is empty.
    Header = $"Variable {strVariable} {strUseParent}{RuleOperator.ToString(NotOperator)} {Value}"
    TypeName = "Numeric Rule"

  End Sub

End Class
