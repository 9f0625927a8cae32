' A classification rule that compares the selection's value for a chosen variable with the rule's
' Value text, using a string operator and optional case sensitivity. Its settings are read through
' CachedValue and written through TypedValue or Value. AppliesTo does the comparison and logs each
' step. GetPotentialValuesFor offers the variables that the enclosing classification references,
' and ReferencedParameterPaths reports the parameter paths the chosen variable draws on.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
  Partial Public Class VariableRuleSection
    Inherits ClassificationRuleSectionBase

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(parent As ClassificationSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New()
    End Sub

    Public Sub New(element As System.Xml.Linq.XElement)
      MyBase.New(element)
    End Sub

    Public Overrides ReadOnly Property IsStatic As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
      Get
        ' With no variable chosen there are no paths; otherwise there is one path per value source
        ' that the variable resolves to.
        Dim v = Me.Variable
        If v Is Nothing Then Return New String() {}
        Return v.ResolveValueSources.Select(Function(vt) vt.ParameterPath)
      End Get
    End Property

    <IsProfileSectionReference>
    <PropertyCategory("Behavior")>
    Public Property Variable As VariableSection
      Get
        Return Me.TypedProperty(Of VariableSection).CachedValue
      End Get
      Set(ByVal value As VariableSection)
        Me.TypedProperty(Of VariableSection).TypedValue = value
      End Set
    End Property

    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Overloads Property [Operator] As VariableRuleOperator
      Get
        Return Me.TypedProperty(Of VariableRuleOperator).CachedValue
      End Get
      Set(value As VariableRuleOperator)
        Me.TypedProperty(Of VariableRuleOperator).TypedValue = value
      End Set
    End Property


    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property CaseSensitive As Boolean
      Get
        Return Me.TypedProperty(Of Boolean).CachedValue
      End Get
      Set(value As Boolean)
        Me.TypedProperty(Of Boolean).TypedValue = value
      End Set
    End Property


    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Overloads Property Value As String
      Get
        Return Me.Property("Value").CachedValue
      End Get
      Set(ByVal value As String)
        Me.Property("Value").Value = value
      End Set
    End Property

    ''' <summary>
    ''' New rules start as a VariableRule element with a fresh GUID Id, the Equals operator and an
    ''' xmlns:cw declaration for the Profile 6.0.0 namespace.
    ''' </summary>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
      Dim cmt = New XElement(XName.Get("VariableRule", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"))
      cmt.Add(New XAttribute(XName.Get("Id"), Guid.NewGuid.ToString))
      cmt.Add(New XAttribute(XName.Get("Operator"), VariableRuleOperator.Equals))
      cmt.Add(New XAttribute(XName.Get("cw", XNamespace.Xmlns.NamespaceName), XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")))
      Return cmt
    End Function

    ''' <summary>
    ''' NotOperator is only logged here; the returned result is the plain comparison without
    ''' negation. Comparisons use the current culture and ignore case unless CaseSensitive is set.
    ''' Example: Value "ab" with Contains, not case-sensitive, against the variable value "XABY"
    ''' gives True.
    ''' </summary>
    Public Overrides Function AppliesTo(selection As ISelection, logger As ILogger) As Boolean
      logger.LogVerbose("Evaluating {0}, operator = {1}, notOperator = {2}", TypeName, Me.Operator, NotOperator)
      If selection Is Nothing Then
        Using New TraceCategory
          Trace.TraceWarning("Cannot evaluate rule. Selection is null.")
        End Using
        logger.LogVerbose("No selection, result = False")
        Return False
      End If
      Dim v As VariableSection = Me.Variable
      ' No variable chosen means the rule fails, without a log entry.
      If v Is Nothing Then Return False
      Dim variableValue = selection.VariableValue(v.Id)
      ' A missing variable value is treated as empty, so IsEmpty matches it and the string methods
      ' below have a value to work on.
      If variableValue Is Nothing Then variableValue = String.Empty
      Dim comn As StringComparer
      Dim comp As StringComparison
      If Me.CaseSensitive Then
        comn = StringComparer.CurrentCulture
        comp = StringComparison.CurrentCulture
      Else
        comn = StringComparer.CurrentCultureIgnoreCase
        comp = StringComparison.CurrentCultureIgnoreCase
      End If
      Dim expression As String = Me.Value
      logger.LogVerbose("Rule value = {0}, Variable value = {1}", expression, variableValue)
      Dim result = False
      Select Case Me.Operator
        Case VariableRuleOperator.Contains
          ' An empty rule Value makes Contains, StartsWith and EndsWith true for any variable
          ' value, while Equals then matches only an empty one.
          result = variableValue.IndexOf(expression, 0, comp) >= 0
        Case VariableRuleOperator.EndsWith
          result = variableValue.EndsWith(expression, comp)
        Case VariableRuleOperator.StartsWith
          result = variableValue.StartsWith(expression, comp)
        Case VariableRuleOperator.Equals
          result = variableValue.Equals(expression, comp)
        Case VariableRuleOperator.IsEmpty
          result = String.IsNullOrEmpty(variableValue)
        ' An unknown operator is logged as an error, and the rule returns False.
        Case Else
          logger.LogError("Invalid operator value! {0}", Me.Operator)
      End Select
      logger.LogVerbose("Preliminary rule result: {0}", result)
      Return result

    End Function

    ''' <summary>
    ''' For the Variable property, the choices are the variables referenced by the
    ''' ClassificationSectionBase parent that FindParent returns, with Nothing first so the
    ''' reference can be cleared. Other properties use the base list.
    ''' </summary>
    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
      If prop.PropertyInfo.Name = NameOf(Variable) Then
        Dim result = Me.FindParent(Of ClassificationSectionBase).ResolveReferencedVariables.ToList
        result.Insert(0, Nothing)
        Return result
      End If
      Return MyBase.GetPotentialValuesFor(prop)
    End Function
  End Class
End Namespace
