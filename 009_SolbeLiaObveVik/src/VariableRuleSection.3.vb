' A classification rule that matches when a selection's value for a chosen variable compares to a
' fixed string under a chosen operator. Settings live in profile-section properties: typed ones
' are read through CachedValue and written through TypedValue. AppliesTo reads the variable's
' value from the selection by the variable's Id and compares it with culture-aware string
' comparison. GetPotentialValuesFor lists the candidate variables from the nearest classification
' parent.
Imports System.Xml.Linq
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">


Namespace SolbeLia.ObveVik
Partial Public Class VariableRuleSection : Inherits ClassificationRuleSectionBase

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(parent As ClassificationSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(element As XElement)
        MyBase.New(element)
    End Sub

    Public Overrides ReadOnly Property IsStatic As Boolean
        Get
            ' Always False, because the outcome depends on the selection's variable value at
            ' evaluation time.
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
        Get
            Dim v = Me.Variable

            If v Is Nothing Then
                ' With no variable set there are no parameter paths to report.
                Return {}
            End If

            ' Each value source the variable resolves to contributes its ParameterPath.
            Return v _
            .ResolveValueSources() _
            .Select(Function(vt) vt.ParameterPath)
        End Get
    End Property

    <PropertyCategory("Behavior")>
    <IsProfileSectionReference>
    Public Property Variable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)().CachedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)().TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property [Operator] As VariableRuleOperator
        Get
            Return TypedProperty(Of VariableRuleOperator).CachedValue
        End Get
        Set(value As VariableRuleOperator)
            TypedProperty(Of VariableRuleOperator).TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property CaseSensitive As Boolean
        Get
            Return TypedProperty(Of Boolean)().CachedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)().TypedValue = value
        End Set
    End Property

    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property Value As String
        Get
            Return [Property].CachedValue
        End Get
        Set(value As String)
            ' Value is the untyped string property, written through Value rather than TypedValue.
            [Property].Value = value
        End Set
    End Property

    ''' <summary>
    ''' Creates new element with required attributes
    ''' </summary>
    ''' <remarks>Required attributes are populated with default values when appropriate.</remarks>
    Protected Overrides Function CreateElement() As XElement
        ' A new rule gets a fresh GUID Id and defaults to the Equals operator.
        Dim e = <cw:VariableRule Id=<%= Guid.NewGuid.ToString %> Operator=<%= VariableRuleOperator.Equals %>/>
        Return e
    End Function

    Public Overrides Function AppliesTo(selection As ISelection, logger As ILogger) As Boolean
        ' NotOperator is only logged here; the result returned below does not apply it.
        logger.LogVerbose("Evaluating {0}, operator = {1}, notOperator = {2}", TypeName, [Operator], NotOperator)

        If selection Is Nothing Then
            Using New TraceCategory
                Trace.TraceWarning("Cannot evaluate rule. Selection is null.")
            End Using

            logger.LogVerbose("No selection, result = False")
            Return False
        Else

            Dim v = Variable
            ' A missing variable yields False without any log entry.
            If (v Is Nothing) Then
                Return False
            Else
                'Variable is set. Retrieve variable value from selection
                Dim variableValue = selection.VariableValue(v.Id)
                ' A missing value is treated as an empty string, so IsEmpty is True for both a
                ' missing and an empty value.
                If variableValue Is Nothing Then variableValue = ""

                'Get case option used for string comparison
                Dim sc As StringComparer
                Dim sc2 As StringComparison

                ' CaseSensitive picks between CurrentCulture and CurrentCultureIgnoreCase for the
                ' comparisons below.
                If Me.CaseSensitive Then
                    sc = StringComparer.CurrentCulture
                    sc2 = StringComparison.CurrentCulture
                Else
                    sc = StringComparer.CurrentCultureIgnoreCase
                    sc2 = StringComparison.CurrentCultureIgnoreCase
                End If

                Dim tableValue As String = Me.Value
                logger.LogVerbose("Rule value = {0}, Variable value = {1}", tableValue, variableValue)


                Dim result As Boolean = False

                ' For example, a variable value of "Bracket-A" and a rule value of "bracket" give
                ' True for StartsWith and Contains when not case sensitive, and False for Equals.
                ' IsEmpty ignores the rule value.
                Select Case [Operator]
                    Case VariableRuleOperator.Contains
                        result = variableValue.IndexOf(tableValue, 0, sc2) >= 0
                    Case VariableRuleOperator.EndsWith
                        result = variableValue.EndsWith(tableValue, sc2)
                    Case VariableRuleOperator.StartsWith
                        result = variableValue.StartsWith(tableValue, sc2)
                    Case VariableRuleOperator.Equals
                        result = variableValue.Equals(tableValue, sc2)
                    Case VariableRuleOperator.IsEmpty
                        result = String.IsNullOrEmpty(variableValue)
                    Case Else
                        ' An unknown operator leaves the result False.
                        logger.LogError("Invalid operator value! {0}", [Operator])
                End Select

                logger.LogVerbose("Preliminary rule result: {0}", result)

                Return result
            End If
        End If
    End Function

    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        Select Case prop.PropertyInfo.Name
            Case "Variable"
                ' Candidate variables come from the nearest ClassificationSectionBase ancestor.
                Dim parent = FindParent(Of ClassificationSectionBase)()
                Dim variables = parent.ResolveReferencedVariables().ToList

                ' Nothing is put first so that "no variable" is the first choice offered.
                variables.Insert(0, Nothing)

                Return variables
        End Select

        ' Every property other than Variable falls through to the base list.
        Return MyBase.GetPotentialValuesFor(prop)
    End Function
End Class
End Namespace
