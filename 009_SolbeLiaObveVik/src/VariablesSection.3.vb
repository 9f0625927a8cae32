' Holds a profile's variable definitions and turns them into lookup tables and value mappers used
' when values are evaluated. Variables and groups come from the child sections, and the default
' group is picked out by its Id when the children are created. Legacy VariableDefinitionGroup
' elements are converted into user groups. The target queries and CreateVariableMapper resolve
' value sources through ParameterPath strings, while the type tables and the object mapper key on
' variable names or equation names. Both mapper factories build their delegate once and cache it
' in an instance field, so later calls return that same delegate.
Imports System.Globalization
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Xml
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class VariablesSection
    Inherits BuiltinProfileSection

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Friend Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Gathers the legacy data, value targets and value sources of every variable and keeps the
    ''' first target seen for each ParameterPath; for example, two variables both writing
    ''' Weight@CustomProperties yield only the first variable's target. The getter is called here
    ''' without a guard, so every target reached must supply a path.
    ''' </summary>
    Public Function ResolveAllVariableTargets() As IEnumerable(Of VariableTargetSection)
        Dim allTargets As New Dictionary(Of String, VariableTargetSection)()

        For Each variable As VariableSection In AllVariables
            Dim legacyDatas As IEnumerable(Of VariableTargetSection) = variable.ResolveLegacyDatas()
            Dim variableTargets As IEnumerable(Of VariableTargetSection) = variable.ResolveValueTargets()
            Dim variableSources As IEnumerable(Of VariableTargetSection) = variable.ResolveValueSources()
            ' Union drops targets that compare equal, and the dictionary below removes those that
            ' merely share a path.
            Dim allV As IEnumerable(Of VariableTargetSection) = legacyDatas.Union(variableTargets).Union(variableSources)

            For Each variableTarget As VariableTargetSection In allV
                If Not allTargets.ContainsKey(variableTarget.ParameterPath) Then
                    allTargets.Add(variableTarget.ParameterPath, variableTarget)
                End If
            Next
        Next

        Return allTargets.Values
    End Function

    Public ReadOnly Property AllVariables As IEnumerable(Of VariableSection)
        Get
            Return FindChildren(Of VariableSection)(Nothing)
        End Get
    End Property


    Public ReadOnly Property AllVariableGroups As IEnumerable(Of VariableGroupSection)
        Get
            ' The typed From clause casts each child, so enumerating throws if any child is not a
            ' VariableGroupSection.
            Return From g As VariableGroupSection In Children
        End Get
    End Property


    ''' <summary>
    ''' Set only by CreateChildren; Nothing until then.
    ''' </summary>
    Private _defaultGroup As DefaultVariableGroupSection

    Public ReadOnly Property DefaultGroup As DefaultVariableGroupSection
        Get
            Return _defaultGroup
        End Get
    End Property

    Protected Overrides Sub ParseLegacyData()
        Dim variableDefinitionGroupsName As XName = GetXmlNamespace(var).GetName("VariableDefinitionGroup")

        ' The element is detached from any parent first; then each legacy VariableDefinitionGroup
        ' child becomes a UserVariableGroupSection, and only after that does the base parse run.
        If Element.Parent IsNot Nothing Then
            Element.Remove()
        End If

        ParseLegacyData(Of UserVariableGroupSection)(Element.Elements(variableDefinitionGroupsName), "Variable Groups", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Public Overrides Sub CreateChildren()

        Dim variableDefinitionGroupsName As XName = GetXmlNamespace(var).GetName("VariableDefinitionGroup")

        ' The default group is added from the VariableDefinitionGroup element whose Id is
        ' DefaultVariableGroup, before the base class's CreateChildren runs.
        _defaultGroup = AddChild(Of DefaultVariableGroupSection)(From e As XElement In Element.Elements(variableDefinitionGroupsName) Where e.@Id = "DefaultVariableGroup" Select e)
        MyBase.CreateChildren()
    End Sub


    Protected Overrides Function CreateElement() As XElement
        Dim element As XElement

        element = <var:VariableDefinitions/>

        Return element
    End Function

    Public Function FindVariableByName(ByVal name As String) As VariableSection
        For Each v As VariableSection In AllVariables
            ' Names match by invariant, case-insensitive comparison; the first match wins, and no
            ' match returns Nothing.
            If String.Equals(name, v.Name, StringComparison.InvariantCultureIgnoreCase) Then
                Return v
            End If
        Next

        Return Nothing
    End Function

    Public Function FindVariableByEquationName(ByVal equationName As String) As VariableSection
        For Each v As VariableSection In AllVariables
            If String.Equals(equationName, v.EquationVariableName, StringComparison.InvariantCultureIgnoreCase) Then
                Return v
            End If
        Next

        Return Nothing
    End Function

    Public Function FindGroupByName(ByVal groupName As String) As UserVariableGroupSection
        ' Only the first group whose display name matches case-insensitively is considered; if it
        ' is not a UserVariableGroupSection, the result is Nothing even when a later group of that
        ' type has the same name.
        Dim g As VariableGroupSection = AllVariableGroups.Where(Function(c As VariableGroupSection) String.Equals(c.DisplayName, groupName, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault()

        If g Is Nothing Then
            Return Nothing
        End If

        If TypeOf g Is UserVariableGroupSection Then
            Return DirectCast(g, UserVariableGroupSection)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Maps each value-source path to the variables reading from it; for example, variables A and B
    ''' both sourcing Weight@CustomProperties give one entry holding A then B. A variable is added
    ''' once per matching source, so it appears twice in a list if two of its sources share a path.
    ''' </summary>
    Public Function ResolveParameterPathToVariableSections() As Dictionary(Of String, List(Of VariableSection))
        Dim result = New Dictionary(Of String, List(Of VariableSection))()

        For Each v As VariableSection In AllVariables.ToArray()
            For Each vt As VariableTargetSection In v.ResolveValueSources()
                Dim linkedVariables As List(Of VariableSection)

                Try
                    ' A target whose ParameterPath is the base getter throws here and is skipped
                    ' without adding an entry.
                    If result.ContainsKey(vt.ParameterPath) Then
                        linkedVariables = result(vt.ParameterPath)
                    Else
                        linkedVariables = New List(Of VariableSection)()
                        result.Add(vt.ParameterPath, linkedVariables)
                    End If

                Catch ex As NotImplementedException
                    Continue For
                End Try

                linkedVariables.Add(v)
            Next
        Next

        Return result
    End Function

    Public Function CreateVariableDictionary() As VariableTypeDictionary
        Dim dictionary As VariableTypeDictionary = New VariableTypeDictionary()

        ' Each variable's type is Double for Float, Integer for Integer and String for any other
        ' data type, and it is added under the variable's Name together with its accessor.
        VisitAll(Of VariableSection)(Function(vs As VariableSection) As Boolean
                                         Dim dataTypeObj As Type

                                         Select Case vs.DataType
                                             Case VariableDataType.Float
                                                 dataTypeObj = GetType(Double)
                                             Case VariableDataType.Integer
                                                 dataTypeObj = GetType(Integer)
                                             Case Else
                                                 dataTypeObj = GetType(String)
                                         End Select

                                         dictionary.Add(vs.Name, dataTypeObj, vs.CreateAccessor())
                                         Return True
                                     End Function)

        Return dictionary
    End Function

    Friend Function CollectDataTypes() As Dictionary(Of String, Type)
        Dim result As New Dictionary(Of String, Type)

        ' Both casings of item are seeded because the dictionary compares keys case-sensitively; a
        ' variable whose equation name is item or Item overwrites that entry.
        result.Add("item", GetType(IItem))
        result.Add("Item", GetType(IItem))

        ' Indexer assignment lets a later variable with the same equation name replace the earlier
        ' type instead of throwing as Add would.
        RootSection.Variables.VisitAll(Of VariableSection)(
            Function(s As VariableSection) As Boolean
                Dim es As String = s.EquationVariableName

                Select Case s.DataType
                    Case VariableDataType.Float
                        result(es) = GetType(Double)
                    Case VariableDataType.Integer
                        result(es) = GetType(Integer)
                    Case Else
                        result(es) = GetType(String)
                End Select

                Return True
            End Function)

        Return result

    End Function

    Private _cachedMapper As IDocumentReferenceIterator.VariableMapper = Nothing
    Private _cachedObjectMapper As Func(Of IDictionary(Of String, Object), IDictionary) = Nothing

    ''' <summary>
    ''' Builds, once per instance, a delegate that copies the input and sets a value for every
    ''' variable Id and equation name, taken from the first of that variable's source paths present
    ''' in the input; variables added after the first call are not reflected.
    ''' </summary>
    Public Function CreateVariableMapper() As IDocumentReferenceIterator.VariableMapper
        If _cachedMapper IsNot Nothing Then
            Return _cachedMapper
        End If

        Dim mapper As Dictionary(Of String, Func(Of IDictionary(Of String, Object), Object)) = New Dictionary(Of String, Func(Of IDictionary(Of String, Object), Object))()
        For Each v As VariableSection In FindChildren(Of VariableSection)(Nothing)
            ' Temporary targets and empty paths are excluded, so a variable with only those
            ' sources always maps to Nothing.
            Dim valueSources As IEnumerable(Of VariableTargetSection) = v.ResolveValueSources().Where(Function(s As VariableTargetSection) s.GetType() IsNot GetType(TemporaryVariableTargetSection))

            Dim targets As IEnumerable(Of String) = valueSources.Select(Function(s As VariableTargetSection) As String
                                                                            Return s.ParameterPath
                                                                        End Function).Where(Function(s As String) Not String.IsNullOrEmpty(s))

            Dim filter As Func(Of IDictionary(Of String, Object), Object)

            If targets.Count() = 0 Then
                filter = Function(dict As IDictionary(Of String, Object)) As Object
                             Return Nothing
                         End Function
            Else
                ' The targets query is lazy and re-evaluated on each call, so paths are tried in
                ' source order; with sources Weight@CustomProperties and Mass@CustomProperties and
                ' only Mass present, Mass's value is returned. Any exception is traced and gives
                ' Nothing.
                filter = Function(dict As IDictionary(Of String, Object)) As Object
                             Dim result As Object

                             Try
                                 For idx As Integer = 0 To targets.Count() - 1
                                     Dim target As String = targets(idx)

                                     If dict.ContainsKey(target) Then
                                         result = dict(target)
                                         Return result
                                     End If
                                 Next
                             Catch ex As Exception
                                 Trace.TraceError(ex.Message)
                             End Try

                             Return Nothing
                         End Function
            End If

            ' The same filter is stored under both the Id and the equation name, so the output
            ' carries the value under either key.
            mapper(v.Id) = filter
            mapper(v.EquationVariableName) = filter
        Next

        Dim varNames As List(Of String) = mapper.Keys.ToList()

        Dim varFunc = Function(input As IDictionary(Of String, Object)) As IDictionary(Of String, Object)
                          Dim output As Dictionary(Of String, Object) = New Dictionary(Of String, Object)(input)

                          varNames.ForEach(Sub(id As String)
                                               output(id) = mapper(id).Invoke(input)
                                           End Sub)
                          Return output
                      End Function

        _cachedMapper = New IDocumentReferenceIterator.VariableMapper(Function(input As IDictionary(Of String, Object)) As IDictionary(Of String, Object)
                                                                          ' The copy compares keys case-insensitively, so
                                                                          ' input keys differing only by case make the
                                                                          ' constructor throw ArgumentException; every
                                                                          ' registered key is then overwritten, with Nothing
                                                                          ' where no source path is present.
                                                                          Dim output As Dictionary(Of String, Object) = New Dictionary(Of String, Object)(input, StringComparer.InvariantCultureIgnoreCase)

                                                                          varNames.ForEach(Sub(id As String)
                                                                                               output(id) = mapper(id).Invoke(input)
                                                                                           End Sub)
                                                                          Return output
                                                                      End Function)

        Return _cachedMapper
    End Function


    ''' <summary>
    ''' Builds, once per instance, a delegate that converts each input value keyed by an equation
    ''' name to its variable's data type; keys absent from the input stay absent, unlike in
    ''' CreateVariableMapper.
    ''' </summary>
    Public Function CreateVariableToObjectMapper() As Func(Of IDictionary(Of String, Object), IDictionary)
        If _cachedObjectMapper Is Nothing Then
            Dim accessor As Char = "."c
            ' Values written with a dot as decimal point are rewritten to the current culture's
            ' separator before parsing; under a culture using a comma, 2.5 becomes 2,5 and parses
            ' to 2.5.
            Dim separator As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Dim mapper As New Dictionary(Of String, Func(Of Object, Object))()
            Dim stringFilter As Func(Of String, String) = Function(s As String) s
            If accessor <> separator Then
                stringFilter = Function(s As String) s.Replace(accessor, separator)
            End If

            For Each v As VariableSection In FindChildren(Of VariableSection)(Nothing)
                Dim filter As Func(Of Object, Object) = Nothing

                Select Case v.DataType
                    Case VariableDataType.Integer
                        ' Null becomes 0, and text that does not parse as an integer also leaves
                        ' 0, since the TryParse result is ignored.
                        filter = Function(o As Object) As Object
                                     If o Is Nothing Then
                                         Return 0
                                     End If

                                     Dim i As Integer = 0
                                     Dim s As String = stringFilter(CStr(o))
                                     Integer.TryParse(s, i)
                                     Return i
                                 End Function
                    Case VariableDataType.Float
                        ' Same rule as the integer case: null or unparsable text gives 0.0.
                        filter = Function(o As Object) As Object
                                     If o Is Nothing Then
                                         Return 0.0R
                                     End If

                                     Dim i As Double = 0
                                     Dim s As String = stringFilter(CStr(o))
                                     Double.TryParse(s, i)
                                     Return i
                                 End Function
                    Case VariableDataType.String
                        ' Non-null values pass through unchanged, and variables of other data
                        ' types get no filter, so their values are copied as given.
                        filter = Function(o As Object) If(o Is Nothing, String.Empty, o)
                End Select

                If filter IsNot Nothing Then
                    mapper(v.EquationVariableName) = filter
                End If
            Next

            Dim varNames As List(Of String) = mapper.Keys.ToList()

            _cachedObjectMapper = Function(input As IDictionary(Of String, Object)) As IDictionary
                                      ' The output is a case-insensitive copy of the input, but
                                      ' the presence check below uses the input's own comparer.
                                      Dim output As Dictionary(Of String, Object) = New Dictionary(Of String, Object)(input, StringComparer.InvariantCultureIgnoreCase)

                                      varNames.ForEach(Sub(key As String)
                                                           If Not input.ContainsKey(key) Then
                                                               Return
                                                           End If

                                                           output(key) = mapper(key).Invoke(input(key))
                                                       End Sub)

                                      Return output
                                  End Function
        End If

        Return _cachedObjectMapper
    End Function
End Class
End Namespace
