' Holds the settings of an assignment step as typed properties over its XML element: a target
' variable, a source variable, a lookup table with key and value columns, and an expression. Two
' values are derived from the expression and cached on the instance. AffectingCacheItemIds
' collects the parameter paths of the variables the expression mentions. Compile turns the
' expression into a delegate with Z.Expressions. Both caches are filled on first access and then
' reused, so the expression and the root section's variables must be set before either is first
' read.
Imports System.ComponentModel
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

Public Class AssignVariableValueSection
    Inherits UserDefinedProfileSection


    Public Sub New(ByVal parent As TableViewsSection , ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        'for internal use only
    End Sub

    ''' <summary>
    ''' Each new element gets a fresh Guid Id attribute in no namespace. It also gets a cw prefix
    ''' declaration, which comes from the reserved xmlns namespace and is bound to the profile
    ''' namespace, so the element serializes with that prefix.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement

        Dim xns = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")

        Dim xe = New XElement( xns.GetName("AssignVariableValue"))

        xe.Add( New XAttribute(XNamespace.Get("").GetName("Id"), Guid.NewGuid))

        xe.Add( New XAttribute( XNamespace.Get( "http://www.w3.org/2000/xmlns/" ).GetName( "cw" ) , xns.NamespaceName ) )

        Return xe

    End Function

    ''' <summary>
    ''' Maps each variable's EquationVariableName to the parameter paths of its resolved value
    ''' sources. It is built once, from the root section's variables, on the first read of
    ''' AffectingCacheItemIds.
    ''' </summary>
    Private _cacheItemNamesByVariableName As Dictionary(Of String, IEnumerable(Of String))

    ''' <summary>
    ''' Holds a deferred LINQ query, not a list. The filtering runs again on each enumeration, but
    ''' always against the expression text captured at the first read.
    ''' </summary>
    Dim _affectingCacheItemIds As IEnumerable(Of String) = Nothing
    Public ReadOnly Property AffectingCacheItemIds As IEnumerable(Of String)
        Get
            If _cacheItemNamesByVariableName Is Nothing Then
                _cacheItemNamesByVariableName = New Dictionary(Of String, IEnumerable(Of String))

                For Each vs As VariableSection In Me.RootSection.Variables.FindChildren(Of VariableSection)(Nothing)
                    ' When several variables share an EquationVariableName, the first one found is
                    ' kept, since Dictionary.Add would throw on the repeated key.
                    If _cacheItemNamesByVariableName.ContainsKey(vs.EquationVariableName) Then
                        Continue For
                    End If

                    _cacheItemNamesByVariableName.Add(vs.EquationVariableName, vs.ResolveValueSources().Select(Function (tvs) tvs.ParameterPath))
                Next
            End If

            If _affectingCacheItemIds Is Nothing Then

                ' The expression is copied to a local so the query tests one fixed string instead
                ' of re-reading the property for every entry.
                Dim expr As String = Expression
                ' A variable counts when its name occurs anywhere in the expression text, as a
                ' plain substring. For example, Expression "Width * Qty" with Width → {A, B} and
                ' Qty → {B, C} yields A, B, C, with the second B removed by Distinct. A Nothing
                ' expression throws once a non-empty map is enumerated.
                _affectingCacheItemIds = _cacheItemNamesByVariableName. _
                                            Where(Function(kvp) expr.Contains(kvp.Key)). _
                                            SelectMany(Function (kvp) kvp.Value).Distinct()

            End If

            Return _affectingCacheItemIds

        End Get
    End Property

    ''' <summary>
    ''' Returns the raw string stored under the Variable property, without resolving it to a
    ''' VariableSection the way Variable does.
    ''' </summary>
    Public ReadOnly Property VariableRef As String
        Get
            Return Me.Property("Variable").Value
        End Get
    End Property

    <IsProfileSectionReference(), Category("GeneralProperties")>
    Public Property Variable As VariableSection
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
        End Get
    End Property

    <Category("GeneralProperties"), IsProfileSectionReference()>
    Public Property SourceVariable As VariableSection
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("SourceVariable").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of VariableSection)("SourceVariable").TypedValue
        End Get
    End Property

    <IsEditableProperty(), Category("GeneralProperties")>
    Public Property WriteToSourceVariable As Boolean
        Set(ByVal value As Boolean)
            Me.TypedProperty(Of Boolean)("WriteToSourceVariable").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of Boolean)("WriteToSourceVariable").TypedValue
        End Get
    End Property

    <Category("LookupTable"), IsProfileSectionReference()>
    Public Property LookupTable As ListSection
        Set(ByVal value As ListSection)
            Me.TypedProperty(Of ListSection)("LookupTable").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of ListSection)("LookupTable").TypedValue
        End Get
    End Property

    <Category("LookupTable"), IsProfileSectionReference()>
    Public Property KeyColumn As DataColumnSection
        Set(ByVal value As DataColumnSection)
            Me.TypedProperty(Of DataColumnSection)("KeyColumn").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of DataColumnSection)("KeyColumn").TypedValue
        End Get
    End Property

    <IsProfileSectionReference(), Category("LookupTable")>
    Public Property ValueColumn As DataColumnSection
        Set(ByVal value As DataColumnSection)
            Me.TypedProperty(Of DataColumnSection)("ValueColumn").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of DataColumnSection)("ValueColumn").TypedValue
        End Get
    End Property

    <IsEditableProperty(), Category("GeneralProperties")>
    Public Property Expression As String
        Set(ByVal value As String)
            Me.TypedProperty(Of String)("Expression").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of String)("Expression").TypedValue
        End Get
    End Property

    Dim _cachedDelegate As Func(Of IDictionary, Object)
    ''' <summary>
    ''' Compiles Expression once and returns the same delegate on every later call; the delegate
    ''' takes a dictionary and returns Object. On KeyNotFoundException, a delegate returning Nothing
    ''' for any input is cached instead. Any other exception leaves the cache empty, so the next
    ''' call tries again.
    ''' </summary>
    Public Function Compile() As Func(Of IDictionary, Object)
        If _cachedDelegate Is Nothing Then
            Dim dict = Me.RootSection.Variables.CachedDataTypes
            Try
                _cachedDelegate = Z.Expressions.Eval.Compile(Me.Expression, dict)
            Catch ex As KeyNotFoundException
                ' This is a known bug.
                ' Z.Expressions silently tries to retrieve a variable it cannot get.
                _cachedDelegate = Function(d As IDictionary) Nothing
            End Try

        End If

        Return _cachedDelegate
    End Function
End Class


End Namespace
