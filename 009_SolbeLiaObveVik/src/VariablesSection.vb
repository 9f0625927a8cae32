' Manages a profile's variable definitions: an XML section of variable groups whose descendants
' are VariableSection items. Lookups by name, equation name or group display name walk all
' variables in order, and the resolve methods collect parameter paths from each variable's legacy
' data, value targets and value sources. Two factory methods build delegates that turn an input
' dictionary into a case-insensitive dictionary of variable values, and cache them on first call.
' Neither cache is reset in this class, so later changes to the variables do not reach a mapper
' that has already been built. CreateChildren must run before DefaultGroup holds a value.
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
    Public Class VariablesSection
        Inherits BuiltinProfileSection

        ''' <summary>
        ''' Results are de-duplicated by ParameterPath, and the first section seen for a path wins.
        ''' Variables are visited in AllVariables order, and for each one legacy data comes first,
        ''' then value targets, then value sources. If variables X and Y both reference path "A/B",
        ''' only X's section for "A/B" is returned.
        ''' </summary>
        Public Function ResolveAllVariableTargets() As IEnumerable(Of VariableTargetSection)
            Dim results As New Dictionary(Of String, VariableTargetSection)
            For Each variable In AllVariables

                Dim legacyDatas As IEnumerable(Of VariableTargetSection) = variable.ResolveLegacyDatas
                Dim valueTargets As IEnumerable(Of VariableTargetSection) = variable.ResolveValueTargets
                Dim valueSources As IEnumerable(Of VariableTargetSection) = variable.ResolveValueSources


                ' Union also drops sections that compare equal before the path check below.
                Dim potentialTargets As IEnumerable(Of VariableTargetSection) = legacyDatas.Union(valueTargets).Union(valueSources)
                For Each potentialTarget In potentialTargets
                    If Not results.ContainsKey(potentialTarget.ParameterPath) Then
                        results.Add(potentialTarget.ParameterPath, potentialTarget)
                    End If
                Next potentialTarget
            Next variable
            Return results.Values
        End Function

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub

        Public ReadOnly Property AllVariables As IEnumerable(Of VariableSection)
            Get
                Return FindChildren(Of VariableSection)(Nothing)
            End Get
        End Property

        Public ReadOnly Property AllVariableGroups As IEnumerable(Of VariableGroupSection)
            Get
                ' Each child is cast as the sequence is enumerated, so a child that is not a
                ' VariableGroupSection throws InvalidCastException then, not here.
                Return Children.Select(Function(g) DirectCast(g, VariableGroupSection))
            End Get
        End Property

        Public ReadOnly Property DefaultGroup As DefaultVariableGroupSection
            Get
                Return _defaultGroup
            End Get
        End Property

        ''' <summary>
        ''' The element is detached from any parent before its legacy groups are parsed under the
        ''' "Variable Groups" label, and only then does the base parsing run.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            If Me.Element.Parent IsNot Nothing Then
                Me.Element.Remove()
            End If
            ParseLegacyData(Of UserVariableGroupSection)(Element.<var:VariableDefinitionGroup>, "Variable Groups", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Public Overrides Sub CreateChildren()
            ' The default group is built from elements whose Id is "DefaultVariableGroup" and
            ' stored before the base creates the remaining children. The trailing Select is an
            ' identity projection.
            _defaultGroup = AddChild(Of DefaultVariableGroupSection)(Element.<var:VariableDefinitionGroup>.Where(Function(e) e.@Id = "DefaultVariableGroup").Select(Function(e) e))
            MyBase.CreateChildren()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            ' Used when no existing element is supplied, giving an empty VariableDefinitions root
            ' in the var namespace.
            Dim root = <var:VariableDefinitions/>
            Return root
        End Function

        ''' <summary>
        ''' Linear, case-insensitive search in AllVariables order. It returns the first match, or
        ''' Nothing when there is none.
        ''' </summary>
        Public Function FindVariableByName(name As String) As VariableSection
            For Each var In AllVariables
                If String.Equals(name, var.Name, System.StringComparison.InvariantCultureIgnoreCase) Then
                    Return var
                End If
            Next var
            Return Nothing
        End Function


        ''' <summary>
        ''' Same search as FindVariableByName, but it matches the name used inside equations.
        ''' </summary>
        Public Function FindVariableByEquationName(equationName As String) As VariableSection
            For Each var In AllVariables
                If String.Equals(equationName, var.EquationVariableName, System.StringComparison.InvariantCultureIgnoreCase) Then
                    Return var
                End If
            Next var
            Return Nothing
        End Function

        Public Function FindGroupByName(groupName As String) As UserVariableGroupSection
            ' Only the first group whose DisplayName matches is taken. If that group is not a
            ' UserVariableGroupSection, the result is Nothing even when a later user group has the
            ' same name.
            Return TryCast(AllVariableGroups.Where(Function(c) String.Equals(c.DisplayName, groupName, System.StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault, UserVariableGroupSection)
        End Function


        ''' <summary>
        ''' Builds a reverse index from each value-source parameter path to the variables that read
        ''' from it. If X and Y are both sourced from "P", the result is {"P": [X, Y]}. A variable
        ''' is added once for each of its sources.
        ''' </summary>
        Public Function ResolveParameterPathToVariableSections() As Dictionary(Of String, List(Of VariableSection))
            Dim results = New Dictionary(Of String, List(Of VariableSection))()
            ' ToArray snapshots the variables before the sources are resolved.
            For Each variable In AllVariables.ToArray
                For Each valueSource In variable.ResolveValueSources
                    Dim mappedVariables As List(Of VariableSection)
                    Try
                        If results.ContainsKey(valueSource.ParameterPath) Then
                            mappedVariables = results(valueSource.ParameterPath)
                        Else
                            mappedVariables = New List(Of VariableSection)
                            results.Add(valueSource.ParameterPath, mappedVariables)
                        End If
                    Catch ex As NotImplementedException
                        Continue For
                    End Try
                    mappedVariables.Add(variable)
                Next valueSource
            Next variable
            Return results
        End Function

        ''' <summary>
        ''' Keys are variable display names. Integer maps to Int32, Float maps to Double, and every
        ''' other data type falls back to String.
        ''' </summary>
        Public Function CreateVariableDictionary() As VariableTypeDictionary
            Dim lookup As New VariableTypeDictionary
            VisitAll(Of VariableSection)(
                Function(vs)
                    Dim t As Type
                    Select Case vs.DataType
                        Case VariableDataType.Integer
                            t = GetType(Int32)
                        Case VariableDataType.Float
                            t = GetType(Double)
                        Case Else
                            t = GetType(String)
                    End Select
                    lookup.Add(vs.Name, t, vs.CreateAccessor)
                    Return True
                End Function)
            Return lookup
        End Function

        ''' <summary>
        ''' Keys are equation names, and the walk covers the root section's Variables rather than
        ''' this instance. The "item"/"Item" entries are seeded first, so a variable with either
        ''' equation name replaces them, and a later variable with a repeated name replaces an
        ''' earlier one.
        ''' </summary>
        Friend Function CollectDataTypes() As Dictionary(Of String, Type)
            Dim results As New Dictionary(Of String, Type)() From {
                {"item", GetType(IItem)},
                {"Item", GetType(IItem)}
            }
            RootSection.Variables.VisitAll(Of VariableSection)(Function(s)
                                                                   Dim id = s.EquationVariableName
                                                                   Select Case s.DataType
                                                                       Case VariableDataType.Integer
                                                                           results(id) = GetType(Integer)
                                                                       Case VariableDataType.Float
                                                                           results(id) = GetType(Double)
                                                                       Case Else ' default type
                                                                           results(id) = GetType(String)
                                                                   End Select
                                                                   Return True
                                                               End Function)
            Return results
        End Function

        Private _cachedMapper As IDocumentReferenceIterator.VariableMapper = Nothing

        ''' <summary>
        ''' Every variable is registered under both its Id and its equation name. The mapper copies
        ''' the input into a case-insensitive dictionary and then writes each variable's value under
        ''' both keys. Example: Id "v1", equation "Width", source "Doc/W", input {"Doc/W": 5} gives
        ''' {"Doc/W": 5, "v1": 5, "Width": 5}. An input entry that shares a variable key is
        ''' overwritten, with Nothing if none of that variable's sources is present.
        ''' </summary>
        Public Function CreateVariableMapper() As IDocumentReferenceIterator.VariableMapper
            If _cachedMapper IsNot Nothing Then Return _cachedMapper
            Dim idTupleLookup As New Dictionary(Of String, (compositeId As String, name As String, toValuesProvider As Func(Of IDictionary(Of String, Object), Object)))()
            Dim nonVariableTargetType = GetType(TemporaryVariableTargetSection)

            Dim ids As List(Of String) = Nothing
            For Each variable In FindChildren(Of VariableSection)(Nothing)
                ' Only sections whose exact type is TemporaryVariableTargetSection are excluded,
                ' so subclasses of it remain.
                Dim valueSourcess As IEnumerable(Of VariableTargetSection) = variable.ResolveValueSources.Where(Function(s) s.GetType IsNot nonVariableTargetType)
                ' This is a deferred query, so the Count check and each indexed read inside the
                ' provider re-run ResolveValueSources at the time they run.
                Dim valueSourceIds As IEnumerable(Of String) = valueSourcess.Select(Function(s) s.ParameterPath).Where(Function(s) Not String.IsNullOrEmpty(s))
                Dim tupleComponents As (compositeId As String, name As String, toValuesProvider As Func(Of IDictionary(Of String, Object), Object))
                tupleComponents.compositeId = DirectCast(variable, XmlElementSectionBase).Id
                tupleComponents.name = variable.Name
                If valueSourceIds.Count = 0 Then
                    tupleComponents.toValuesProvider = Function(dict) Nothing
                Else
                    tupleComponents.toValuesProvider = Function(dict As IDictionary(Of String, Object))
                                                           Try
                                                               ' Sources are tried in order, and the first path
                                                               ' present as a key in the raw input supplies the
                                                               ' value.
                                                               For i = 0 To valueSourceIds.Count - 1
                                                                   Dim id = valueSourceIds(i)
                                                                   If dict.ContainsKey(id) Then
                                                                       Return dict(id)
                                                                   End If
                                                               Next
                                                           Catch ex As Exception
                                                               ' Any exception while resolving is traced, and the
                                                               ' variable then maps to Nothing.
                                                               Trace.TraceError(ex.Message)
                                                           End Try
                                                           Return Nothing
                                                       End Function
                End If
                ' When two variables share an Id or equation name, the later one overwrites the
                ' earlier entry.
                idTupleLookup(DirectCast(variable, XmlElementSectionBase).Id) = tupleComponents
                idTupleLookup(variable.EquationVariableName) = tupleComponents
            Next
            ids = idTupleLookup.Keys.ToList()

            Dim mapper As IDocumentReferenceIterator.VariableMapper =
                Function(input As IDictionary(Of String, Object)) As IDictionary(Of String, Object)
                    Dim result As New Dictionary(Of String, Object)(input, StringComparer.InvariantCultureIgnoreCase)
                    ids.ForEach(
                        Sub(id)
                            Dim tuple = idTupleLookup(id)
                            result(id) = tuple.toValuesProvider(input)
                        End Sub)
                    Return result
                End Function
            _cachedMapper = mapper
            Return mapper
        End Function


        Private _cachedObjectMapper As Func(Of IDictionary(Of String, Object), IDictionary) = Nothing
        ''' <summary>
        ''' Converts each input value whose key is a variable's equation name to that variable's
        ''' data type. Keys that are not variables pass through unchanged, and the delegate is built
        ''' once and then reused.
        ''' </summary>
        Public Function CreateVariableToObjectMapper() As Func(Of IDictionary(Of String, Object), IDictionary)

            If _cachedObjectMapper Is Nothing Then
                Dim sepCh = "."c
                Dim decimalSeparator = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                Dim idTupleLookup As New Dictionary(Of String, (canonicalId As String, toValuesProvider As Func(Of Object, Object)))()
                Dim cultureSensativeProvider As Func(Of String, String) = Function(s As String) s
                ' When the current culture's decimal separator is not ".", dots are replaced
                ' before parsing. In a culture using ",", "2.5" becomes "2,5" and parses as 2.5.
                If CStr(sepCh) <> decimalSeparator Then
                    cultureSensativeProvider = Function(s) s.Replace(CStr(sepCh), decimalSeparator)
                End If
                For Each variable In FindChildren(Of VariableSection)(Nothing)
                    Dim tupleComponents As (equationId As String, toValuesProvider As Func(Of Object, Object))

                    tupleComponents.toValuesProvider = Function(o As Object) o
                    tupleComponents.equationId = variable.EquationVariableName

                    Select Case variable.DataType
                        Case VariableDataType.Integer
                            tupleComponents.toValuesProvider =
                                Function(o As Object)
                                    ' A missing value becomes 0. A failed parse also leaves 0, so
                                    ' "2.5" yields 0 here because it is not an integer.
                                    If o Is Nothing Then Return 0
                                    Dim result As Integer = 0
                                    Int32.TryParse(cultureSensativeProvider(CStr(o)), result)
                                    Return result
                                End Function
                        Case VariableDataType.Float
                            tupleComponents.toValuesProvider =
                                Function(o As Object)
                                    ' Nothing becomes 0.0, and unparsable text also yields 0.0.
                                    If o Is Nothing Then Return 0.0
                                    Dim result As Double = 0.0
                                    Double.TryParse(cultureSensativeProvider(CStr(o)), result)
                                    Return result
                                End Function
                        Case VariableDataType.String
                            ' Only Nothing is replaced with String.Empty, and any other object is
                            ' returned unchanged. Data types with no case here keep the identity
                            ' conversion set above.
                            tupleComponents.toValuesProvider = Function(o As Object) If(o Is Nothing, String.Empty, o)
                    End Select
                    ' Every branch assigns a provider, so every variable gets an entry, and a
                    ' repeated equation name keeps the last variable's conversion.
                    If tupleComponents.toValuesProvider IsNot Nothing Then
                        idTupleLookup(tupleComponents.equationId) = tupleComponents
                    End If
                Next variable
                Dim ids = idTupleLookup.Keys.ToList()


                Dim mapper As Func(Of IDictionary(Of String, Object), IDictionary) =
                    Function(input As IDictionary(Of String, Object)) As IDictionary
                        Dim result As New Dictionary(Of String, Object)(input, StringComparer.InvariantCultureIgnoreCase)
                        ids.ForEach(
                            Sub(key As String)
                                ' Key lookup uses the input dictionary's own comparer, so only
                                ' keys present in the input are converted.
                                If input.ContainsKey(key) Then
                                    Dim tuple = idTupleLookup(key)
                                    result(key) = tuple.toValuesProvider(input(key))
                                End If
                            End Sub)
                        Return result
                    End Function
                _cachedObjectMapper = mapper
            End If
            Return _cachedObjectMapper
        End Function

        ''' <summary>
        ''' Set only by CreateChildren, so DefaultGroup returns Nothing until that has run.
        ''' </summary>
        Private _defaultGroup As DefaultVariableGroupSection

    End Class
End Namespace
