' Presents one timestamp rule for editing. It offers the same variable picker and operator choice
' as the numeric rule, plus a date format, a time-span unit and a flag that treats the value as an
' age. The constructor builds the picker first and reads the current operator and unit before the
' first UpdateHeader. Each setter writes into the rule section, rebuilds the header and reports
' the change to the classification editor.
Imports System.Text
Imports SolbeLia.ObveVik

Public Class TimestampRulePresenter
  Inherits RulePresenter(Of TimestampRuleSection)

  Private _selectedVariable As SelectedSectionProperty(Of VariableSection)
  Private _ruleOperators As IEnumerable(Of NumericRuleOperator)
  Private _timeSpanUnits As IEnumerable(Of TimestampRuleTimeSpanUnit)
  Private _ruleOperator As NumericRuleOperator
  Private _timeSpanUnit As TimestampRuleTimeSpanUnit

  Friend Sub New(section As ClassificationEditorPresenter, rule As TimestampRuleSection)
    MyBase.New(section, "Modes.ProfileEditorMode.ProfileSections.ByType.ClassificationSection.Rules.TimestampRule", rule)

    ' Runs before UpdateHeader, which reads the picker's value.
    CreateSelectedVariableProperty()

    _ruleOperators = NumericRuleOperator.AllOperators(ServiceContainer)
    _timeSpanUnits = TimestampRuleTimeSpanUnit.AllUnits(ServiceContainer)
    _ruleOperator = NumericRuleOperator.FromEnum(rule.Operator)
    ' Maps the stored enum back to a unit object, as the operator line above does.
    _timeSpanUnit = TimestampRuleTimeSpanUnit.FromEnum(rule.TimeSpanUnit)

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

  Public ReadOnly Property TimeSpanUnits As IEnumerable(Of TimestampRuleTimeSpanUnit)
    Get
      Return _timeSpanUnits
    End Get
  End Property

  Public Property RuleOperator As NumericRuleOperator
    Get
      Return _ruleOperator
    End Get
    Set(value As NumericRuleOperator)
      If _ruleOperator IsNot value Then
        _ruleOperator = value
        Rule.Operator = _ruleOperator.Value
        UpdateHeader()
        ClassificationEditor.UserMadeChanges()
      End If
    End Set
  End Property

  Public Property DateFormat As String
    Get
      Return Rule.DateFormat
    End Get
    Set(value As String)
      ' The header does not show the format, but the change is still reported.
      Rule.DateFormat = value
      UpdateHeader()
      ClassificationEditor.UserMadeChanges()
    End Set
  End Property

  Public Property TimeSpanUnit As TimestampRuleTimeSpanUnit
    Get
      Return _timeSpanUnit
    End Get
    Set(value As TimestampRuleTimeSpanUnit)
      ' Reference comparison, as for RuleOperator; the unit's enum value is what gets stored in
      ' the rule.
      If _timeSpanUnit IsNot value Then
        _timeSpanUnit = value
        Rule.TimeSpanUnit = value.Value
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
      Rule.Value = value
      UpdateHeader()
      ClassificationEditor.UserMadeChanges()
    End Set
  End Property

  Public Property TreatAsTimeSpan As Boolean
    Get
      Return Rule.TreatAsTimeSpan
    End Get
    Set(value As Boolean)
      Rule.TreatAsTimeSpan = value
      UpdateHeader()
      ClassificationEditor.UserMadeChanges()
    End Set
  End Property

  Private Sub CreateSelectedVariableProperty()
    ' Same wiring as the numeric rule presenter. Picking a variable stores it in the rule,
    ' candidates come from the owning classification section's referenced variables, and the
    ' current pick is matched by Id.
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
    ' Reads the rule's enum operator directly rather than the RuleOperator object, so the wording
    ' here does not come from the operator labels.
    Dim selectedVariable As SelectedVariable = TryCast(_selectedVariable.Value, SelectedVariable)

    Dim variableName As String
    If selectedVariable Is Nothing Then
      variableName = "(?)"
    Else
      variableName = selectedVariable.Header
    End If

    Dim stringBuilder As New StringBuilder()

    stringBuilder.Append(variableName)
    If Rule.UseParent Then
      stringBuilder.Append(" of logical parent")
    End If

    stringBuilder.Append(" is ")

    If Rule.NotOperator Then
      stringBuilder.Append("not ")
    End If

    ' Age wording. With a variable headed Created, EarlierThan and value 3, this builds "Created
    ' is older than 3 " followed by the unit's enum member name. An empty value shows "(?)".
    If TreatAsTimeSpan Then
      Select Case Rule.Operator
        Case NumericRuleSectionBase.NumericRuleOperator.EarlierThan
          stringBuilder.Append("older than")
        Case NumericRuleSectionBase.NumericRuleOperator.LaterThan
          stringBuilder.Append("newer than")
      End Select

      stringBuilder.Append(" ")

      If String.IsNullOrEmpty(Value) Then
        stringBuilder.Append("(?)")
      Else
        stringBuilder.Append(Rule.Value)
      End If

      stringBuilder.Append(" ")

      ' The enum's ToString gives the member name, not a translated label.
      stringBuilder.Append(Rule.TimeSpanUnit.ToString())

      ' ExactEqual gets no word before the value and is marked only by this suffix.
      If Rule.Operator = NumericRuleSectionBase.NumericRuleOperator.ExactEqual Then
        stringBuilder.Append(" older exectly")
      End If
    Else
      ' Date wording compares against the value as written, with the same "(?)" placeholder when
      ' it is empty.
      Select Case Rule.Operator
        Case NumericRuleSectionBase.NumericRuleOperator.EarlierThan
          stringBuilder.Append(" earlier than")
        Case NumericRuleSectionBase.NumericRuleOperator.LaterThan
          stringBuilder.Append(" later than")
      End Select

      stringBuilder.Append(" ")
      If String.IsNullOrEmpty(Rule.Value) Then
        stringBuilder.Append("(?)")
      Else
        stringBuilder.Append(Rule.Value.ToString())
      End If

      If Rule.Operator = NumericRuleSectionBase.NumericRuleOperator.ExactEqual Then
        stringBuilder.Append(" exactly")
      End If
    End If
    Header = stringBuilder.ToString()

    TypeName = "Timestamp Rule"
  End Sub
End Class
