' Defines a profile section that assigns a value to a variable. Its settings live as named
' properties on its XML element: the target variable, an optional source variable, a lookup table
' with key and value columns, and an expression. AffectingCacheItemIds finds which cached item ids
' the expression depends on by matching the root section's variable names against the expression
' text. Compile turns the expression into a delegate, using the root's variable data types. Both
' results are built on first use, kept in fields, and reused on later calls while those fields
' stay set.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports System.ComponentModel.Design

Imports Z.Expressions
Imports Z.Expressions.Eval

Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik

Partial Public Class AssignVariableValueSection
    Inherits UserDefinedProfileSection

    Public Sub New()
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New(parent As TableViewsSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Anytime this variable is set in a macro, nullify its cached item id collection.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property AffectingCacheItemIds As IEnumerable(Of String)
        Get
            ' Builds the map from each equation variable name to its value-source parameter paths
            ' once per instance, from every VariableSection under the root's Variables.
            If _cacheItemNamesByVariableName Is Nothing Then
                _cacheItemNamesByVariableName = New Dictionary(Of String, IEnumerable(Of String))
                Dim validVariables = RootSection.Variables.FindChildren(Of VariableSection)(Nothing)
                For Each v In validVariables
                    ' When two variables share an EquationVariableName, the first one found wins
                    ' and later ones are skipped, so Add never throws on a duplicate key.
                    If _cacheItemNamesByVariableName.ContainsKey(v.EquationVariableName) Then
                        'nop
                    Else
                        ' ResolveValueSources runs now, but the Select over its result is deferred
                        ' and yields ParameterPath values only when enumerated.
                        _cacheItemNamesByVariableName.Add(v.EquationVariableName, v.ResolveValueSources().Select(Function(vs) vs.ParameterPath))
                    End If
                Next
            End If
            ' The stored result is a deferred LINQ query, not a list, so every enumeration reruns
            ' the match against the expression text captured here.
            If _affectingCacheItemIds Is Nothing Then
                Dim expressionVarNames = Me.Expression
                ' Matching is a plain substring test on the expression text, so a name inside a
                ' longer name also counts: for "Width2 * 3", both keys "Width" and "Width2" match.
                Dim validLookups = _cacheItemNamesByVariableName.Where(Function(kvp) expressionVarNames.Contains(kvp.Key))
                ' Distinct drops parameter paths that several matched variables share, so each
                ' cache item id appears once.
                _affectingCacheItemIds = validLookups.SelectMany(Function(kvp) kvp.Value).Distinct
            End If
            Return _affectingCacheItemIds
        End Get
    End Property

    ''' <summary>
    ''' Returns the raw stored reference text of the Variable property without resolving it to a
    ''' VariableSection.
    ''' </summary>
    Public ReadOnly Property VariableRef As String
        Get
            Return Me.Property("Variable").Value
        End Get
    End Property
    <IsProfileSectionReference>
    <Category("GeneralProperties")>
    Public Property Variable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("Variable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("Variable").TypedValue = value
        End Set
    End Property


    ''' <summary>
    ''' Use this variable's value instead of the current value of the variable.
    ''' </summary>
    ''' <returns></returns>
    <IsProfileSectionReference>
    <Category("GeneralProperties")>
    Public Property SourceVariable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("SourceVariable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("SourceVariable").TypedValue = value
        End Set
    End Property

    <Category("GeneralProperties")>
    <IsEditableProperty>
    Public Property WriteToSourceVariable As Boolean
        Get
            Return TypedProperty(Of Boolean)("WriteToSourceVariable").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("WriteToSourceVariable").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference>
    <Category("LookupTable")>
    Public Property LookupTable As ListSection
        Get
            Return TypedProperty(Of ListSection)("LookupTable").TypedValue
        End Get
        Set(value As ListSection)
            TypedProperty(Of ListSection)("LookupTable").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference>
    <Category("LookupTable")>
    Public Property KeyColumn As DataColumnSection
        Get
            Return TypedProperty(Of DataColumnSection)("KeyColumn").TypedValue
        End Get
        Set(value As DataColumnSection)
            TypedProperty(Of DataColumnSection)("KeyColumn").TypedValue = value
        End Set
    End Property
    <IsProfileSectionReference>
    <Category("LookupTable")>
    Public Property ValueColumn As DataColumnSection
        Get
            Return TypedProperty(Of DataColumnSection)("ValueColumn").TypedValue
        End Get
        Set(value As DataColumnSection)
            TypedProperty(Of DataColumnSection)("ValueColumn").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' This is the text that both AffectingCacheItemIds, through substring matching, and Compile,
    ''' through Z.Expressions, work from.
    ''' </summary>
    <Category("GeneralProperties")>
    <IsEditableProperty>
    Public Property Expression As String
        Get
            Return TypedProperty(Of String)("Expression").TypedValue
        End Get
        Set(value As String)
            TypedProperty(Of String)("Expression").TypedValue = value
        End Set
    End Property

    Protected Overrides Function CreateElement() As XElement
        ' Each new element gets a fresh GUID as its Id, in the profile schema namespace.
        Return <cw:AssignVariableValue Id=<%= Guid.NewGuid %>
                                    xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
               </cw:AssignVariableValue>
    End Function

    Public Function Compile() As Func(Of IDictionary, Object)
        ' The delegate is compiled once per instance and returned again on later calls.
        If _cachedDelegate Is Nothing Then
            ' Passing the root's variable data types lets the compiler type each variable name
            ' used in the expression.
            Dim varTypeDict = RootSection.Variables.CachedDataTypes
            Try
                ' The compiled delegate takes a dictionary of variable values and returns the
                ' expression's result. Only a KeyNotFoundException is caught; any other compile
                ' error propagates, leaves the field Nothing, and is retried on the next call.
                _cachedDelegate = Z.Expressions.Eval.Compile(Me.Expression, varTypeDict)
            Catch ex As KeyNotFoundException
                ' The delegate yields the error message, so the assignment shows it instead of Nothing.
                _cachedDelegate = Function(dict) ex.Message
            End Try
        End If
        Return _cachedDelegate
    End Function


End Class


End Namespace
