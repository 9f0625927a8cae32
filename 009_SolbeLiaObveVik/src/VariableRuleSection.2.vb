' Matches a selection by comparing the value it holds for a chosen variable with the rule's Value
' text. AppliesTo fetches that value by the variable's Id and treats a missing value as empty. It
' then applies one of five string operators, with or without case sensitivity, under the current
' culture. ReferencedParameterPaths reports the parameter paths the variable draws from.
' GetPotentialValuesFor offers the variables an editor may pick, drawn from the enclosing
' classification section.
Option Strict On
Option Explicit On
Option Infer Off

Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Partial Public Class VariableRuleSection
        Inherits ClassificationRuleSectionBase

#Region "Constructors"

        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(ByVal parent As ClassificationSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(ByVal element As XElement)
            MyBase.New(element)
        End Sub

#End Region

        Public Overrides ReadOnly Property IsStatic As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Empty when no variable is chosen; otherwise yields one path per value source the
        ''' variable resolves to, evaluated lazily by Select.
        ''' </summary>
        Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
            Get
                Dim varSection As VariableSection = Me.Variable
                If varSection Is Nothing Then Return {}
                Return varSection.ResolveValueSources().Select(Function(vt) vt.ParameterPath)
            End Get
        End Property

        <IsProfileSectionReference>
        <PropertyCategory("Behavior")>
        Public Property Variable As VariableSection
            Get
                Return MyBase.TypedProperty(Of VariableSection)("Variable").CachedValue
            End Get
            Set(value As VariableSection)
                MyBase.TypedProperty(Of VariableSection)("Variable").TypedValue = value
            End Set
        End Property

        <PropertyCategory("Behavior")>
        <IsEditableProperty>
        Public Property [Operator] As VariableRuleOperator
            Get
                Return MyBase.TypedProperty(Of VariableRuleOperator)("Operator").CachedValue
            End Get
            Set(value As VariableRuleOperator)
                MyBase.TypedProperty(Of VariableRuleOperator)("Operator").TypedValue = value
            End Set
        End Property

        <PropertyCategory("Behavior")>
        <IsEditableProperty>
        Public Property CaseSensitive As Boolean
            Get
                Return MyBase.TypedProperty(Of Boolean)("CaseSensitive").CachedValue
            End Get
            Set(value As Boolean)
                MyBase.TypedProperty(Of Boolean)("CaseSensitive").TypedValue = value
            End Set
        End Property

        <PropertyCategory("Behavior")>
        <IsEditableProperty>
        Public Property Value As String
            Get
                Return Me.[Property]("Value").CachedValue
            End Get
            Set(ByVal newValue As String)
                Me.[Property]("Value").Value = newValue
            End Set
        End Property

        ''' <summary>
        ''' Creates a new <see cref="XElement"/> to be added to the DOM
        ''' </summary>
        ''' <remarks>
        ''' Must be implemented in derived classes.
        ''' </remarks>
        Protected Overrides Function CreateElement() As XElement
            ' New rules start with Equals and a fresh Guid Id; no variable or value is set.
            Return <cw:VariableRule Id=<%= Guid.NewGuid().ToString() %> Operator=<%= VariableRuleOperator.Equals %>/>
        End Function

        Public Overrides Function AppliesTo(ByVal selection As ISelection, ByVal logger As ILogger) As Boolean
            ' Logged before the null checks, so a logger must be supplied even when selection is
            ' Nothing.
            logger.LogVerbose("Evaluating {0}, operator = {1}, notOperator = {2}", TypeName, Me.[Operator], NotOperator)

            If selection Is Nothing Then
                Using New TraceCategory()
                    Trace.TraceWarning("Cannot evaluate rule. Selection is null.")
                End Using
                logger.LogVerbose("No selection, result = False")
                Return False
            End If

            Dim varSection As VariableSection = Me.Variable
            ' A rule with no variable chosen never matches and logs nothing further.
            If varSection Is Nothing Then Return False

            Dim varValue As String = selection.VariableValue(varSection.Id)
            ' A missing variable value becomes an empty string, so the operators below never see
            ' Nothing and IsEmpty matches it.
            If varValue Is Nothing Then
                varValue = String.Empty
            End If
            Dim comparer As StringComparison

            ' Only the comparison mode is used below; both branches compare under the current
            ' culture.
            If CaseSensitive Then
                Dim invariantComparer As StringComparer = StringComparer.CurrentCulture
                comparer = StringComparison.CurrentCulture
            Else
                Dim invariantComparer As StringComparer = StringComparer.CurrentCultureIgnoreCase
                comparer = StringComparison.CurrentCultureIgnoreCase
            End If

            Dim ruleValue As String = Me.Value
            logger.LogVerbose("Rule value = {0}, Variable value = {1}", ruleValue, varValue)
            Dim preliminResult As Boolean = False
            Select Case Me.[Operator]
                Case VariableRuleOperator.Contains
                    ' An empty rule value makes Contains, StartsWith and EndsWith true for any
                    ' variable value; with case sensitivity off, the rule value Ab matches the
                    ' variable value xaBy under Contains.
                    preliminResult = varValue.IndexOf(ruleValue, 0, comparer) >= 0
                Case VariableRuleOperator.EndsWith
                    preliminResult = varValue.EndsWith(ruleValue, comparer)
                Case VariableRuleOperator.StartsWith
                    preliminResult = varValue.StartsWith(ruleValue, comparer)
                Case VariableRuleOperator.Equals
                    preliminResult = varValue.Equals(ruleValue, comparer)
                Case VariableRuleOperator.IsEmpty
                    ' IsEmpty ignores both the rule value and the case setting.
                    preliminResult = String.IsNullOrEmpty(varValue)
                Case Else
                    ' An unknown operator is logged as an error and the rule does not match.
                    logger.LogError("Invalid operator value! {0}", Me.[Operator])
            End Select
            logger.LogVerbose("Preliminary rule result: {0}", preliminResult)
            ' NotOperator is only logged here; the returned value is the raw operator result.
            Return preliminResult
        End Function

        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            If prop.PropertyInfo.Name = "Variable" Then
                ' Candidates come from the ClassificationSectionBase found by FindParent, with
                ' Nothing placed first so an editor can clear the choice.
                Dim vars As List(Of VariableSection) = FindParent(Of ClassificationSectionBase)().ResolveReferencedVariables().ToList()
                vars.Insert(0, Nothing)
                Return vars
            End If
            ' Every other property uses the base list of potential values.
            Return MyBase.GetPotentialValuesFor(prop)
        End Function

    End Class

End Namespace
