' Defines a profile section that assigns a variable's value either from a text expression or from
' a key-to-value lookup in a list section. Every setting is read and written by name through the
' base class's property store, so each property name must match the serialized property name.
' AffectingCacheItemIds finds which variables the expression mentions and collects their
' value-source parameter paths. Compile and CompileLookup turn the settings into delegates. The
' lookup delegate, the compiled delegate and the affecting-paths result are each built on first
' use and kept for the section's lifetime. Only Compile(force:=True) rebuilds one of them.
Imports Z.Expressions
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik

  Public Class AssignVariableValueSection
    Inherits UserDefinedProfileSection

    Public Sub New (parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New (parent, serializedSection)
    End Sub

    Friend Sub New (e As XElement)
      MyBase.New (e)
    End Sub

    Public Sub New ()
    End Sub

    ''' <summary>
    ''' Maps each variable's EquationVariableName to the ParameterPath of each of its value sources.
    ''' It is built once from the root section's variables and shared by every later read of
    ''' AffectingCacheItemIds.
    ''' </summary>
    Private _cacheItemNamesByVariableName As IDictionary (Of String, IEnumerable (Of String))
    Private _affectingCacheItemIds As IEnumerable (Of String) = Nothing
    Public ReadOnly Property AffectingCacheItemIds As IEnumerable (Of String)
      Get
        If _cacheItemNamesByVariableName Is Nothing Then
          _cacheItemNamesByVariableName = New Dictionary(Of String, IEnumerable(Of String))
          For Each vs In Me.RootSection.Variables.FindChildren(Of VariableSection)()
            ' When two variables share a name, the first one found wins; skipping the later ones
            ' also keeps Dictionary.Add from throwing on a duplicate key.
            If _cacheItemNamesByVariableName.ContainsKey(vs.EquationVariableName) Then
              Continue For
            End If
            _cacheItemNamesByVariableName.Add(vs.EquationVariableName, vs.ResolveValueSources.Select(Function(vs2) vs2.ParameterPath))
          Next
        End If

        If _affectingCacheItemIds Is Nothing Then
          ' The expression is read once into a local so that the filter below does not go back to
          ' the property store for every key.
          Dim expr = Expression
          ' Matching is a plain case-sensitive substring test, not a parse, so Expression must not
          ' be Nothing. For example, variables "Len" and "Length" both match the expression
          ' "Length * 2", so paths of both are returned.
          Dim affectingCacheKVPs = _cacheItemNamesByVariableName.Where(Function(kvp) expr.Contains(kvp.Key))
          ' Distinct drops a parameter path that is shared by several matched variables, and
          ' ToArray fixes the result so the deferred queries do not run again on later reads.
          _affectingCacheItemIds = affectingCacheKVPs.SelectMany(Function(kvp) kvp.Value).Distinct.ToArray
        End If

        Return _affectingCacheItemIds
      End Get
    End Property

    ''' <summary>
    ''' Returns the raw stored text of the "Variable" property, unlike Variable, which returns the
    ''' resolved VariableSection.
    ''' </summary>
    Public ReadOnly Property VariableRef As String
      Get
        Return Me.Property("Variable").Value
      End Get
    End Property
    
    <PropertyCategory("GeneralProperties")>
    <IsProfileSectionReference>
    Public Property SourceVariable As VariableSection
      Get
        Return Me.TypedProperty(Of VariableSection)("SourceVariable").TypedValue
      End Get
      Set (value As VariableSection)
        Me.TypedProperty(Of VariableSection)("SourceVariable").TypedValue = value
      End Set
    End Property

    <PropertyCategory("GeneralProperties")>
    <IsProfileSectionReference>
    Public Property Variable As VariableSection
      Get
        Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
      End Get
      Set (value As VariableSection)
        Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
      End Set
    End Property
    
    <PropertyCategory("GeneralProperties")>
    <IsEditableProperty>
    Public Property WriteToSourceVariable As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("WriteToSourceVariable").TypedValue
      End Get
      Set (value As Boolean)
        Me.TypedProperty(Of Boolean)("WriteToSourceVariable").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' LookupTable, KeyColumn and ValueColumn are the three inputs of CompileLookup, and all must
    ''' be set for a working lookup.
    ''' </summary>
    <IsProfileSectionReference>
    <PropertyCategory("LookupTable")>
    Public Property LookupTable As ListSection
      Get
        Return Me.TypedProperty(Of ListSection)("LookupTable").TypedValue
      End Get
      Set (value As ListSection)
        Me.TypedProperty(Of ListSection)("LookupTable").TypedValue = value
      End Set
    End Property

    <PropertyCategory("LookupTable")>
    <IsProfileSectionReference>
    Public Property KeyColumn As DataColumnSection
      Get
        Return Me.TypedProperty(Of DataColumnSection)("KeyColumn").TypedValue
      End Get
      Set (value As DataColumnSection)
        Me.TypedProperty(Of DataColumnSection)("KeyColumn").TypedValue = value
      End Set
    End Property
    
    <IsProfileSectionReference>
    <PropertyCategory("LookupTable")>
    Public Property ValueColumn As DataColumnSection
      Get
        Return Me.TypedProperty(Of DataColumnSection)("ValueColumn").TypedValue
      End Get
      Set (value As DataColumnSection)
        Me.TypedProperty(Of DataColumnSection)("ValueColumn").TypedValue = value
      End Set
    End Property

    <PropertyCategory("GeneralProperties")>
    <IsEditableProperty>
    Public Property Expression As String
      Get
        Return Me.TypedProperty(Of String)("Expression").TypedValue
      End Get
      Set (value As String)
        Me.TypedProperty(Of String)("Expression").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Builds the empty XML element for a new section: AssignVariableValue in the profile schema
    ''' namespace, a fresh Guid as Id, and a "cw" prefix declaration for that namespace.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
      Dim ns As System.Xml.Linq.XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
      Dim e As XElement = New XElement(ns + "AssignVariableValue")
      e.Add(New XAttribute(XNamespace.None + "Id", Guid.NewGuid()))
      e.Add(New XAttribute(XNamespace.Xmlns + "cw", ns))
      Return e
    End Function

    ''' <summary>
    ''' Compiles expression text with Z.Expressions against the data types of the root section's
    ''' variables. It returns a delegate that takes a dictionary of variable values and yields the
    ''' computed value.
    ''' </summary>
    Friend Shared Function CompileExpression (rootSection As RootSection, expressionText As String, throwException As Boolean) As Func(Of IDictionary, Object)

      Dim variables = rootSection.Variables.CollectDataTypes

      Dim context As New EvalContext
      ' Registering the Expressions type and its static methods lets expression text call those
      ' helpers. The aliases allow writing xpr, IIf and TryCatch without the full type name.
      context.RegisterType(GetType(Expressions))
      context.RegisterStaticMethod(GetType(Expressions))
      context.RegisterAlias("xpr", "Expressions")
      context.RegisterAlias("IIf", "Expressions.IIf")
      context.RegisterAlias("TryCatch", "Expressions.TryCatch")
      
      ' Both flags together make member names and variable names match regardless of case, so
      ' "Qty" and "qty" resolve alike.
      context.BindingFlags = context.BindingFlags Or Reflection.BindingFlags.IgnoreCase
      context.IsCaseSensitive = False

      Try
        Return context.Compile(expressionText, variables)
      Catch ex As Exception

        ' Throw without an argument rethrows and keeps the original stack trace.
        If throwException Then
          Throw
        End If

        ' Compile errors are not raised here: they are traced, and the returned delegate yields
        ' the error message, so a bad expression assigns its error text as the value.
        Trace.TraceError("Error when compiling variable expression ""{0}"": {1}", expressionText, ex.Message)

        '' Return a function that just returns the error string only. 
        Return Function(dict) ex.Message
      End Try

    End Function

    ''' <summary>
    ''' Holds the compiled expression, so that later Compile calls reuse it without compiling again.
    ''' </summary>
    Private _cachedDelegate As Func(Of IDictionary, Object)
    Public Function Compile (Optional force As Boolean = False) As Func(Of IDictionary, Object)
      ' force both recompiles and turns on throwing, because it is passed as throwException. For
      ' example, a bad expression compiled by Compile() caches the error-message delegate, and
      ' every later Compile() returns that same delegate. Only Compile(True) compiles again and
      ' raises the error.
      If force Or _cachedDelegate Is Nothing Then
        _cachedDelegate = CompileExpression(Me.RootSection, Me.Expression, force)
      End If
      Return _cachedDelegate
    End Function

    Private _compiledLookup As Func(Of String, String)
    Public Function CompileLookup As Func(Of String, String)
      ' When the table, key column or value column is missing, the cached function returns a fixed
      ' message for every key. The first missing setting, checked in that order, decides which
      ' message it returns.
      If _compiledLookup Is Nothing Then
        If Me.LookupTable Is Nothing Then
          _compiledLookup = Function(s) "No lookup table"
        ElseIf Me.KeyColumn Is Nothing Then
          _compiledLookup = Function(s) "No key column"
        ElseIf Me.ValueColumn Is Nothing Then
          _compiledLookup = Function(s) "No value column"
        Else
          ' The lookup dictionary is built once, so rows added to the table later are not seen by
          ' this delegate.
          Dim lookupDict = LookupTable.ToLookupDict(Me.KeyColumn, Me.ValueColumn)

          ' A key that is not in the table yields String.Empty, not an error.
          _compiledLookup = Function(key) If(lookupDict.ContainsKey(key), lookupDict.Item(key), String.Empty)
        End If

      End If
      Return _compiledLookup
    End Function

  End Class

End Namespace
