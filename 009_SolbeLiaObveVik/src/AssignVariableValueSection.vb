' Defines a profile section that assigns a value to a variable in one of two ways: by evaluating
' an expression string, or by looking up a key in a list section. The expression is compiled with
' Z.Expressions against the variable names and types collected from the root section. The
' resulting delegate is cached until a forced recompile. AffectingCacheItemIds finds the variables
' named in the expression and gathers the parameter paths of their value sources. CompileLookup
' turns the lookup table's key and value columns into a cached string-to-string function. The
' configurable values are read and written through named properties of the underlying element.
Imports System.Reflection
Imports Z.Expressions
Imports SolbeLia.Interfaces.Cad
Imports <xmlns:cw="http://schemas.example/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Partial Public Class AssignVariableValueSection
        Inherits UserDefinedProfileSection
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Built on first read and reused on every later read, so a later change to Expression does
        ''' not recompute the result.
        ''' </summary>
        Public ReadOnly Property AffectingCacheItemIds() As IEnumerable(Of String)
            Get
                ' First cache: a map from each variable's equation name to the parameter paths of
                ' its value sources, built once from all VariableSection children of the root
                ' section's variables.
                If _cacheItemNamesByVariableName Is Nothing Then
                    _cacheItemNamesByVariableName = New Dictionary(Of String, IEnumerable(Of String))
                    For Each section In Me.RootSection.Variables.FindChildren(Of VariableSection)(Nothing)
                        ' When two variables share an equation name, only the first one found is
                        ' kept.
                        If Not _cacheItemNamesByVariableName.ContainsKey(section.EquationVariableName) Then
                            ' ResolveValueSources runs here, but the projection to ParameterPath
                            ' is deferred until SelectMany enumerates it below.
                            _cacheItemNamesByVariableName.Add(section.EquationVariableName, section.ResolveValueSources().Select(Function(vs) vs.ParameterPath))
                        End If
                    Next
                End If
                ' The name test is a plain substring check on the expression text, so a name that
                ' occurs inside a longer name also matches; for example, variables "L" and "Len"
                ' both match the expression "Len * 2".
                If _affectingCacheItemIds Is Nothing Then
                    Dim expr = Expression
                    ' ToArray fixes the distinct paths once, so the cached result does not rerun
                    ' the query on each read.
                    _affectingCacheItemIds = _cacheItemNamesByVariableName.Where(Function(kvp) expr.Contains(kvp.Key)).SelectMany(Function(kvp) kvp.Value).Distinct().ToArray()
                End If
                Return _affectingCacheItemIds
            End Get
        End Property
#Region "Public common properties"
        Public ReadOnly Property VariableRef() As String
            Get
                ' Returns the raw stored text of the Variable property, whereas the Variable
                ' property below resolves it to a VariableSection.
                Return MyBase.Property("Variable").Value
            End Get
        End Property
        <IsProfileSectionReference()>
        <PropertyCategory("GeneralProperties")>
        Public Property SourceVariable() As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("SourceVariable").TypedValue
            End Get
            Set(ByVal value As VariableSection)
                Me.TypedProperty(Of VariableSection)("SourceVariable").TypedValue = value
            End Set
        End Property
        <IsProfileSectionReference()>
        <PropertyCategory("GeneralProperties")>
        Public Overloads Property Variable() As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
            End Get
            Set(ByVal value As VariableSection)
                Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
            End Set
        End Property
        <IsEditableProperty()>
        <PropertyCategory("GeneralProperties")>
        Public Overloads Property WriteToSourceVariable() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("WriteToSourceVariable").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("WriteToSourceVariable").TypedValue = value
            End Set
        End Property
        <IsProfileSectionReference()>
        <PropertyCategory("LookupTable")>
        Public Overloads Property LookupTable() As ListSection
            Get
                Return Me.TypedProperty(Of ListSection)("LookupTable").TypedValue
            End Get
            Set(ByVal value As ListSection)
                Me.TypedProperty(Of ListSection)("LookupTable").TypedValue = value
            End Set
        End Property
        <IsProfileSectionReference()>
        <PropertyCategory("LookupTable")>
        Public Overloads Property KeyColumn() As DataColumnSection
            Get
                Return Me.TypedProperty(Of DataColumnSection)("KeyColumn").TypedValue
            End Get
            Set(ByVal value As DataColumnSection)
                Me.TypedProperty(Of DataColumnSection)("KeyColumn").TypedValue = value
            End Set
        End Property
        <IsProfileSectionReference()>
        <PropertyCategory("LookupTable")>
        Public Overloads Property ValueColumn() As DataColumnSection
            Get
                Return Me.TypedProperty(Of DataColumnSection)("ValueColumn").TypedValue
            End Get
            Set(ByVal value As DataColumnSection)
                Me.TypedProperty(Of DataColumnSection)("ValueColumn").TypedValue = value
            End Set
        End Property
        <IsEditableProperty()>
        <PropertyCategory("GeneralProperties")>
        Public Overloads Property Expression() As String
            Get
                Return Me.TypedProperty(Of String)("Expression").TypedValue
            End Get
            Set(ByVal value As String)
                Me.TypedProperty(Of String)("Expression").TypedValue = value
            End Set
        End Property
#End Region
        Protected Overrides Function CreateElement() As XElement
            ' Each new element gets a freshly generated Guid as its Id.
            Dim e As XElement = <cw:AssignVariableValue Id=<%= Guid.NewGuid() %>/>
            Return e
        End Function
        ''' <summary>
        ''' Compiles expression into a delegate that takes a dictionary of variable values and
        ''' returns the result. Variable names and their types come from the root section's
        ''' variables, and member binding and names are case-insensitive. The Expressions type and
        ''' its static methods are registered, reachable by name, through the alias xpr, or as IIf
        ''' and TryCatch.
        ''' </summary>
        Friend Shared Function CompileExpression(rootSection As RootSection, expression As String, throwException As Boolean) As Func(Of IDictionary, Object)
            Dim dict = rootSection.Variables.CollectDataTypes()
            Dim ctx As EvalContext = New EvalContext()
            ctx.RegisterType(GetType(Expressions))
            ctx.RegisterStaticMethod(GetType(Expressions))
            ctx.RegisterAlias("xpr", "Expressions")
            ctx.RegisterAlias("IIf", "Expressions.IIf")
            ctx.RegisterAlias("TryCatch", "Expressions.TryCatch")
            ctx.BindingFlags = ctx.BindingFlags Or BindingFlags.IgnoreCase
            ctx.IsCaseSensitive = False
            Try
                Return ctx.Compile(expression, CType(dict, IDictionary(Of String, Type)))
            Catch ex As Exception
                If throwException Then
                    Throw
                End If
                Trace.TraceError("Error when compiling variable expression ""{0}"": {1}", expression, ex.Message)
                Return Function(ByVal values As IDictionary) ex.Message
            End Try
        End Function
        ''' <summary>
        ''' Returns the cached delegate, compiling only on the first call or when force is True.
        ''' force is also passed as throwException, so a forced compile raises errors, while an
        ''' unforced one caches the error-message delegate; for example, after a failed Compile(),
        ''' later calls keep returning the message until Compile(True) is called.
        ''' </summary>
        Public Function Compile(Optional force As Boolean = False) As Func(Of IDictionary, Object)
            If force Or _cachedDelegate Is Nothing Then
                _cachedDelegate = CompileExpression(RootSection, Expression, force)
            End If
            Return _cachedDelegate
        End Function
        ''' <summary>
        ''' Builds the lookup once and reuses it. Each missing setting replaces the function with
        ''' one that returns a fixed message. The checks run in order, so when several are missing
        ''' the last message wins: no table and no value column gives "No value column".
        ''' </summary>
        Public Function CompileLookup() As Func(Of String, String)
            If _compiledLookup Is Nothing Then
                If Me.LookupTable Is Nothing Then
                    _compiledLookup = Function(s) "No lookup table"
                End If
                If Me.KeyColumn Is Nothing Then
                    _compiledLookup = Function(s) "No key column"
                End If
                If Me.ValueColumn Is Nothing Then
                    _compiledLookup = Function(s) "No value column"
                End If
                If _compiledLookup Is Nothing Then
                    ' Only reached when table, key column and value column are all set; the
                    ' dictionary is built once here and captured by the closure.
                    Dim asDict = Me.LookupTable.ToLookupDict(Me.KeyColumn, Me.ValueColumn)
                    _compiledLookup = Function(key)
                                          ' A Nothing key, or a key not in the table, yields
                                          ' Nothing rather than throwing.
                                          If key Is Nothing Then
                                              Return Nothing
                                          End If
                                          If asDict.ContainsKey(key) Then
                                              Return asDict(key)
                                          End If
                                          Return Nothing
                                      End Function
                End If
            End If
            Return _compiledLookup
        End Function
    End Class

End Namespace
