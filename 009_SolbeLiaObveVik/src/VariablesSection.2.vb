' Holds the variable groups and offers lookups and derived maps over every variable beneath them.
' Legacy parsing detaches the element and parses each VariableDefinitionGroup as a user group.
' CreateChildren picks out the default group by Id before the base creates the rest. Other methods
' walk the variables' value sources and targets by ParameterPath to build path indexes and type
' tables. They also build two cached mapper functions: one enriches a name-to-value dictionary
' with per-variable values, the other converts raw values to each variable's data type.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Diagnostics
Imports System.Linq
Imports System.ComponentModel
Imports System.Xml.Linq
Imports SolbeLia.Interfaces.Cad
Imports System
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik
Public Class VariablesSection
    Inherits BuiltinProfileSection

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)

    End Sub

    Friend Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' For each variable, Union merges legacy data, value targets and value sources, dropping
    ''' repeated instances. The dictionary then keeps only the first target seen for each
    ''' ParameterPath across all variables, in that order of sources.
    ''' </summary>
    Public Function ResolveAllVariableTargets() As IEnumerable(Of VariableTargetSection)
        Dim t = New Dictionary(Of String, VariableTargetSection)
        For Each vs In Me.AllVariables
            Dim legacyDatas As IEnumerable(Of VariableTargetSection) = vs.ResolveLegacyDatas
            Dim valueTargets = vs.ResolveValueTargets()
            Dim valueSources = vs.ResolveValueSources()
            For Each s In legacyDatas.Union(valueTargets).Union(valueSources)
                If Not t.ContainsKey(s.ParameterPath) Then
                    t.Add(s.ParameterPath, s)
                End If
            Next
        Next
        Return t.Values
    End Function

    Public ReadOnly Property AllVariables As IEnumerable(Of VariableSection)
        Get
            Return FindChildren(Of VariableSection)(Nothing)
        End Get
    End Property

    Public ReadOnly Property AllVariableGroups As IEnumerable(Of VariableGroupSection)
        Get
            ' Each child is cast lazily, so a child that is not a VariableGroupSection throws only
            ' when enumeration reaches it.
            Return Me.Children.Select(Function(g) CType(g, VariableGroupSection))
        End Get
    End Property

    Public ReadOnly Property DefaultGroup As DefaultVariableGroupSection
        Get
            Return _defaultGroup
        End Get
    End Property

    Protected Overrides Sub ParseLegacyData()
        ' The element is detached from its parent before its VariableDefinitionGroup children are
        ' parsed as user groups under "Variable Groups".
        If Element.Parent IsNot Nothing Then
            Element.Remove()
        End If

        ParseLegacyData(Of UserVariableGroupSection)(Element.Elements(XName.Get("VariableDefinitionGroup", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")), "Variable Groups", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Public Overrides Sub CreateChildren()
        ' Only a VariableDefinitionGroup whose Id attribute equals "DefaultVariableGroup"
        ' qualifies. It is stored in _defaultGroup before the base creates the remaining children.
        _defaultGroup = AddChild(Of DefaultVariableGroupSection)(Element.Elements(XName.Get("VariableDefinitionGroup", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")).Where(Function(e) e.@Id = "DefaultVariableGroup").Select(Function(e) e))

        MyBase.CreateChildren()
    End Sub

    Protected Overrides Function CreateElement() As XElement
        Dim e = <var:VariableDefinitions xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        Return e
    End Function

    ''' <summary>
    ''' Uses a case-insensitive invariant comparison and returns the first match in AllVariables
    ''' order, or Nothing.
    ''' </summary>
    Public Function FindVariableByName(ByVal name As String) As VariableSection
        For Each v In Me.AllVariables
            If String.Equals(name, v.Name, StringComparison.InvariantCultureIgnoreCase) Then
                Return v
            End If
        Next
        Return Nothing
    End Function

    Public Function FindVariableByEquationName(ByVal equationName As String) As VariableSection
        For Each v In Me.AllVariables
            If String.Equals(equationName, v.EquationVariableName, StringComparison.InvariantCultureIgnoreCase) Then
                Return v
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing when no DisplayName matches, or when the first match is not a
    ''' UserVariableGroupSection, because TryCast yields Nothing instead of throwing.
    ''' </summary>
    Public Function FindGroupByName(ByVal groupName As String) As UserVariableGroupSection
        Dim f = Me.AllVariableGroups.Where(Function(c) String.Equals(c.DisplayName, groupName, StringComparison.InvariantCultureIgnoreCase))
        Return TryCast(f.FirstOrDefault, UserVariableGroupSection)
    End Function

    ''' <summary>
    ''' Inverts value sources into a map from path to reading variables. If A and B both have a
    ''' source with path "P", the result holds "P" -&gt; [A, B]. A variable with two sources on one
    ''' path is listed twice.
    ''' </summary>
    Public Function ResolveParameterPathToVariableSections() As Dictionary(Of String, List(Of VariableSection))
        Dim allVariables = Me.AllVariables.ToArray()

        Dim dict = New Dictionary(Of String, List(Of VariableSection))

        For i = 0 To allVariables.Length - 1

            Dim variableSection = allVariables(i)
            For Each parameterPath In variableSection.ResolveValueSources()
                Dim list As List(Of VariableSection)

                ' Only the ParameterPath lookups sit in the Try. A source whose getter throws
                ' NotImplementedException is skipped, and the loop moves to the next source of the
                ' same variable.
                Try
                    If dict.ContainsKey(parameterPath.ParameterPath) Then
                        list = dict.Item(parameterPath.ParameterPath)
                    Else
                        list = New List(Of VariableSection)
                        dict.Add(parameterPath.ParameterPath, list)
                    End If
                Catch ex As NotImplementedException
                    Continue For
                End Try
                list.Add(variableSection)
            Next
        Next
        Return dict
    End Function

    ''' <summary>
    ''' Keys are variable names. Integer maps to Integer, Float to Double and any other data type to
    ''' String, and each entry carries the accessor the variable builds for itself.
    ''' </summary>
    Public Function CreateVariableDictionary() As VariableTypeDictionary
        Dim dict = New VariableTypeDictionary()
        VisitAll(Of VariableSection)(Function(vs)
                                         Dim type As Type
                                         Select Case vs.DataType
                                             Case VariableDataType.Integer
                                                 type = GetType(Integer)
                                             Case VariableDataType.Float
                                                 type = GetType(Double)
                                             Case Else
                                                 type = GetType(String)
                                         End Select
                                         dict.Add(vs.Name, type, vs.CreateAccessor())
                                         Return True
                                     End Function)
        Return dict
    End Function

    ''' <summary>
    ''' Keys are equation names and the indexer overwrites. A later variable with a duplicate
    ''' equation name, or one named "item" or "Item", replaces the earlier type or the seeded IItem
    ''' entry. It reads RootSection.Variables rather than this instance.
    ''' </summary>
    Friend Function CollectDataTypes() As Dictionary(Of String, Type)
        Dim dict = New Dictionary(Of String, Type) From {
                {"item", GetType(SolbeLia.ObveVik.Activities.Api.IItem)},
                {"Item", GetType(SolbeLia.ObveVik.Activities.Api.IItem)}
            }
        RootSection.Variables.VisitAll(Of VariableSection)(
            Function(s)
                Dim equationVariableName = s.EquationVariableName
                Select Case s.DataType

                    Case VariableDataType.Integer
                        dict(equationVariableName) = GetType(Integer)
                    Case VariableDataType.Float
                        dict(equationVariableName) = GetType(Double)
                    Case Else
                        dict(equationVariableName) = GetType(String)
                End Select
                Return True
            End Function)
        Return dict
    End Function

    ''' <summary>
    ''' Built once and cached, so later changes to the variables are not reflected in the returned
    ''' mapper. Each variable's accessor returns the input value at the first of its non-empty
    ''' source paths found in the input. Sources whose exact type is TemporaryVariableTargetSection
    ''' are ignored; the check uses GetType equality, so subclasses still count.
    ''' </summary>
    Public Function CreateVariableMapper() As IDocumentReferenceIterator.VariableMapper
        If _cachedMapper Is Nothing Then
            Dim keyValueDict = New Dictionary(Of String, (Id As String, Name As String, Accessor As Func(Of IDictionary(Of String, Object), Object)))()

            Dim referencedParameterPathType As Type = GetType(TemporaryVariableTargetSection)
            For Each s In FindChildren(Of VariableSection)(Nothing)

                Dim k As (String, String, Func(Of IDictionary(Of String, Object), Object))
                ' This query is deferred, so ResolveValueSources is evaluated again each time the
                ' accessor counts or indexes it.
                Dim parameterPaths = s.ResolveValueSources().Where(Function(t) Not t.GetType() Is referencedParameterPathType).
                Select(Function(t) t.ParameterPath).
                Where(Function(c) Not String.IsNullOrEmpty(c))
                If parameterPaths.Count = 0 Then
                    k.Item3 = Function(dict) Nothing
                Else
                    k.Item3 = Function(dict)
                                  Try
                                      For index = 0 To parameterPaths.Count - 1
                                          Dim parameterPath = parameterPaths(index)

                                          If dict.ContainsKey(parameterPath) Then
                                              Return dict(parameterPath)
                                          End If
                                      Next
                                  Catch e As Exception
                                      ' Errors while reading paths are traced and the accessor
                                      ' then returns Nothing.
                                      Trace.TraceError(e.Message)
                                  End Try
                                  Return Nothing
                              End Function
                End If

                k.Item1 = s.Id
                k.Item2 = s.Name
                ' The same entry is stored under both the Id and the equation name, so the output
                ' shows the value under each. A later variable with a colliding key overwrites the
                ' earlier one.
                keyValueDict(s.Id) = k
                keyValueDict(s.EquationVariableName) = k
            Next


            Dim keys = keyValueDict.Keys.ToList()
            ' The input is copied case-insensitively, then every key is set, to Nothing if no path
            ' matches. Example: input {"P": 5} with one variable of Id "v1", equation name "x" and
            ' source path "P" gives {"P": 5, "v1": 5, "x": 5}. Accessors read the original input,
            ' so path matching follows its comparer.
            _cachedMapper = Function(input As IDictionary(Of String, Object))
                                Dim t = New Dictionary(Of String, Object)(input, StringComparer.InvariantCultureIgnoreCase)
                                keys.ForEach(Sub(id)
                                                 Dim tuple = keyValueDict.Item(id)

                                                 t(id) = tuple.Item3(input)
                                             End Sub)
                                Return t
                            End Function
        End If

        Return _cachedMapper
    End Function

    ''' <summary>
    ''' Caches for the two mapper factories, each filled on its first call.
    ''' </summary>
    Private _cachedMapper As IDocumentReferenceIterator.VariableMapper = Nothing
    Private _cachedObjectMapper As Func(Of IDictionary(Of String, Object), IDictionary) = Nothing

    ''' <summary>
    ''' Builds, once, a converter keyed by equation name that turns raw values into each variable's
    ''' data type. String values and other data types pass through, and Nothing becomes 0, 0.0 or an
    ''' empty string.
    ''' </summary>
    Public Function CreateVariableToObjectMapper() As Func(Of IDictionary(Of String, Object), IDictionary)
        If _cachedObjectMapper Is Nothing Then

            Dim valueSeparator As Char = "."c
            Dim originalDelimiter = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

            Dim keyValueDict = New Dictionary(Of String, (String, Func(Of Object, Object)))

            ' Text is normalised to the current culture's decimal separator before parsing. With a
            ' comma separator, "3.5" becomes "3,5", Double parsing yields 3.5, and Integer parsing
            ' fails and leaves 0.
            Dim polisher As Func(Of String, String) = Function(s) s
            If valueSeparator <> originalDelimiter Then
                polisher = Function(s) s.Replace(valueSeparator, originalDelimiter)
            End If

            For Each v In FindChildren(Of VariableSection)(Nothing)
                Dim tuple As (String, Func(Of Object, Object))
                tuple.Item2 = Function(o) o
                tuple.Item1 = v.EquationVariableName
                Select Case v.DataType

                    Case VariableDataType.Integer
                        tuple.Item2 = Function(o As Object)
                                          If o Is Nothing Then
                                              Return CInt(0)
                                          End If
                                          Dim val As Integer = Nothing
                                          ' CStr formats non-string values with the current
                                          ' culture, and a failed TryParse leaves val at 0 instead
                                          ' of raising.
                                          Integer.TryParse(polisher(CStr(o)), val)
                                          Return val
                                      End Function
                    Case VariableDataType.Float
                        tuple.Item2 = Function(o As Object)
                                          If o Is Nothing Then
                                              Return CDbl(0.0)
                                          End If
                                          Dim val As Double = Nothing
                                          Double.TryParse(polisher(CStr(o)), val)
                                          Return val
                                      End Function
                    Case VariableDataType.String
                        tuple.Item2 = Function(o As Object)
                                          If o Is Nothing Then
                                              Return String.Empty
                                          End If
                                          Return o
                                      End Function
                End Select
                If tuple.Item2 IsNot Nothing Then
                    keyValueDict(tuple.Item1) = tuple
                End If
            Next

            Dim keys = keyValueDict.Keys.ToList()

            ' Only keys present in the input are converted, using the input's own comparer. All
            ' other entries are copied unchanged into a case-insensitive result.
            _cachedObjectMapper = Function(input)
                                      Dim t = New Dictionary(Of String, Object)(input, StringComparer.InvariantCultureIgnoreCase)
                                      keys.ForEach(Sub(key)
                                                       If input.ContainsKey(key) Then
                                                           Dim accessor = keyValueDict(key)
                                                           t(key) = accessor.Item2(input(key))
                                                       End If
                                                   End Sub)
                                      Return t
                                  End Function
        End If
        Return _cachedObjectMapper
    End Function

    ''' <summary>
    ''' Assigned in CreateChildren and Nothing until then.
    ''' </summary>
    Private _defaultGroup As DefaultVariableGroupSection
End Class
End Namespace
