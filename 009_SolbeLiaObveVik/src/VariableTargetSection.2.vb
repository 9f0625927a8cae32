' Holds a profile's variable definitions as XML in the VariableDefinition schema namespace, and
' the targets each variable reads from or writes to. VariablesSection finds variables and groups
' by name, groups variables by the parameter path of their value sources, and builds type tables
' keyed by name or equation name. Its two mapper factories build a delegate on first call and
' store it, so later calls return that delegate even if the variables have changed since.
' VariableTargetSection is the base for all targets: its legacy parsing unwraps an old wrapper
' element and replaces itself with the typed target chosen by the inner element's local name.
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik
Public Class VariablesSection
    Inherits BuiltinProfileSection

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Friend Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Legacy datas are taken first, then value targets, then value sources, and the first target
    ''' seen for a ParameterPath wins, so later targets with the same path are dropped.
    ''' ParameterPath is read without a Try here, so a NotImplementedException from the base
    ''' property leaves this method.
    ''' </summary>
    Public Function ResolveAllVariableTargets() As IEnumerable(Of VariableTargetSection)
      Dim variableTargetLookup As New Dictionary(Of String, VariableTargetSection)

      For Each v In AllVariables
        Dim legacyDatas As IEnumerable(Of VariableTargetSection) = v.ResolveLegacyDatas()
        Dim valueTargets As IEnumerable(Of VariableTargetSection) = v.ResolveValueTargets()
        Dim valueSources As IEnumerable(Of VariableTargetSection) = v.ResolveValueSources()

        Dim allSources As IEnumerable(Of VariableTargetSection) = legacyDatas.Union(valueTargets).Union(valueSources)
        For Each vts In allSources
          If Not variableTargetLookup.ContainsKey(vts.ParameterPath) Then
            variableTargetLookup.Add(vts.ParameterPath, vts)
          End If
        Next
      Next

      Return variableTargetLookup.Values
    End Function

    Public ReadOnly Property AllVariables As IEnumerable(Of VariableSection)
      Get
        ' Every search below enumerates this sequence, so each lookup is a linear scan over all
        ' variables.
        Return FindChildren(Of VariableSection)(Nothing)
      End Get
    End Property

    Public ReadOnly Property AllVariableGroups As IEnumerable(Of VariableGroupSection)
      Get
        ' CType on each child means enumerating this throws InvalidCastException as soon as a
        ' child is not a VariableGroupSection.
        Return Children.Select(Function(g) CType(g, VariableGroupSection))
      End Get
    End Property

    ''' <summary>
    ''' Set only by CreateChildren, so it stays Nothing until children have been created.
    ''' </summary>
    Private _defaultGroup As DefaultVariableGroupSection
    Public ReadOnly Property DefaultGroup As DefaultVariableGroupSection
      Get
        Return Me._defaultGroup
      End Get
    End Property

    Protected Overrides Sub ParseLegacyData()
      If Element.Parent IsNot Nothing Then
        Element.Remove()
      End If

      ' Every VariableDefinitionGroup child element is parsed as a user group under "Variable
      ' Groups" before the base class parses the rest.
      ParseLegacyData(Of UserVariableGroupSection)(Element.Elements(XName.Get("VariableDefinitionGroup", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")), "Variable Groups", Nothing)
      MyBase.ParseLegacyData()
    End Sub

    Public Overrides Sub CreateChildren()
      ' Only group elements whose Id attribute is exactly "DefaultVariableGroup" are handed to
      ' AddChild for the default group, and this runs before the base creates the remaining
      ' children.
      Me._defaultGroup = AddChild(Of DefaultVariableGroupSection)(Element.Elements(XName.Get("VariableDefinitionGroup", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")).Where(
        Function(e) e.@Id = "DefaultVariableGroup").
        Select(Function(e) e))
      MyBase.CreateChildren()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      Dim e As New XElement(XName.Get("VariableDefinitions", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"))
      ' Declares the schema namespace with the "var" prefix, so elements in that namespace
      ' serialize as var:... rather than with a default xmlns.
      e.Add(New XAttribute(XName.Get("var", "http://www.w3.org/2000/xmlns/"), XNamespace.Get("http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")))

      Return e
    End Function

    Public Function FindVariableByName(name As String) As VariableSection
      For Each v In AllVariables
        ' Case-insensitive invariant match; the first variable in enumeration order wins and
        ' Nothing means no match.
        If String.Equals(name, v.Name, StringComparison.InvariantCultureIgnoreCase) Then
          Return v
        End If
      Next

      Return Nothing
    End Function

    Public Function FindVariableByEquationName(equationName As String) As VariableSection
      For Each v In AllVariables
        ' Same scan as FindVariableByName, but it matches EquationVariableName instead of Name.
        If String.Equals(equationName, v.EquationVariableName, StringComparison.InvariantCultureIgnoreCase) Then
          Return v
        End If
      Next

      Return Nothing
    End Function

    Public Function FindGroupByName(groupName As String) As UserVariableGroupSection
      ' Only the first group with a matching DisplayName is cast; if that group is not a
      ' UserVariableGroupSection, the result is Nothing even when a later group would match.
      Return TryCast(AllVariableGroups.Where(Function(c) String.Equals(c.DisplayName, groupName, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault(), UserVariableGroupSection)
    End Function

    Public Function ResolveParameterPathToVariableSections() As Dictionary(Of String, List(Of VariableSection))
      ' Default comparer, so paths are matched case-sensitively. For example, if variables A and B
      ' both have a value source with path "X", the result maps "X" to [A, B]. A variable with two
      ' sources on the same path is listed twice.
      Dim lookup As New Dictionary(Of String, List(Of VariableSection))()

      Dim variables As VariableSection() = AllVariables.ToArray()
      For Each variable As VariableSection In variables
        For Each vts As VariableTargetSection In variable.ResolveValueSources()
          Dim l As List(Of VariableSection)
          ' ParameterPath on the base target type throws NotImplementedException, and such a
          ' source is skipped here instead of ending the whole scan.
          Try
            If lookup.ContainsKey(vts.ParameterPath) Then
              l = lookup.Item(vts.ParameterPath)
            Else
              l = New List(Of VariableSection)()
              lookup.Add(vts.ParameterPath, l)
            End If
          Catch ex As System.NotImplementedException
            Continue For
          End Try

          l.Add(variable)
        Next
      Next

      Return lookup
    End Function

    Public Function CreateVariableDictionary() As VariableTypeDictionary
      Dim vtd As New VariableTypeDictionary()
      VisitAll(Of VariableSection)(Function(vs As VariableSection)
                                     Dim variableType As Type
                                     ' Integer maps to Integer, Float maps to Double, and every
                                     ' other data type, including ones added later, falls back to
                                     ' String.
                                     Select Case vs.DataType
                                       Case VariableDataType.Integer
                                         variableType = GetType(Integer)
                                       Case VariableDataType.Float
                                         variableType = GetType(Double)
                                       Case Else
                                         variableType = GetType(String)
                                     End Select

                                     vtd.Add(vs.Name, variableType, vs.CreateAccessor())

                                     Return True
                                   End Function)

      Return vtd
    End Function

    Friend Function CollectDataTypes() As Dictionary(Of String, Type)
      ' Seeds both spellings of "item" with IItem. Since entries are set through the indexer, a
      ' variable whose equation name is "item" or "Item" overwrites that seed, and a later
      ' duplicate equation name overwrites an earlier one.
      Dim variableLookup As New Dictionary(Of String, Type) From {{"item", GetType(SolbeLia.ObveVik.Activities.Api.IItem)}, {"Item", GetType(SolbeLia.ObveVik.Activities.Api.IItem)}}
      ' Walks the root section's variables rather than this instance's, so the result reflects the
      ' root profile.
      RootSection.Variables.VisitAll(Of VariableSection)(Function(s)
                                                           Dim eqn As String = s.EquationVariableName
                                                           Select Case s.DataType
                                                             Case VariableDataType.Integer
                                                               variableLookup(eqn) = GetType(Integer)
                                                             Case VariableDataType.Float
                                                               variableLookup(eqn) = GetType(Double)
                                                             Case Else
                                                               variableLookup(eqn) = GetType(String)
                                                           End Select

                                                           Return True
                                                         End Function)

      Return variableLookup
    End Function

    Public Function CreateVariableMapper() As SolbeLia.Interfaces.Cad.IDocumentReferenceIterator.VariableMapper
      ' Returns the first mapper built; variables added or changed afterwards are not reflected.
      If Me._cachedMapper IsNot Nothing Then
         Return Me._cachedMapper
      End If

      Dim variableToValueLookup As New Dictionary(Of String, Func(Of IDictionary(Of String, Object), Object))

      For Each vs As VariableSection In FindChildren(Of VariableSection)(Nothing)
        ' Only targets whose exact runtime type is TemporaryVariableTargetSection are excluded; a
        ' subclass of it would still be included.
        Dim variableTarget = vs.ResolveValueSources().Where(Function(vtv) Not (vtv.GetType() Is GetType(TemporaryVariableTargetSection)))

        Dim variableNames As IEnumerable(Of String) = variableTarget.Select(Function(vts) vts.ParameterPath).Where(Function(id) Not String.IsNullOrEmpty(id))
        Dim func As Func(Of IDictionary(Of String, Object), Object)
        If variableNames.Count() = 0 Then
          func = Function(dict) (Nothing)
        Else
          func = Function(dict)
                   Try
                     ' Paths are tried in order and the first one present in the input supplies
                     ' the value. Lookup uses the raw input's own comparer, not the
                     ' case-insensitive copy.
                     For i As Integer = 0 To variableNames.Count() - 1
                       Dim key As String = variableNames(i)

                       If (dict.ContainsKey(key)) Then
                         Return dict(key)
                       End If
                     Next
                   Catch ex As Exception
                     ' Any exception is logged through Trace, and the variable then gets Nothing.
                     Trace.TraceError(ex.Message)
                   End Try

                   Return Nothing
                 End Function
        End If

        ' The same resolver is registered under both the section Id and the equation name, so
        ' either key can be used to read the variable.
        variableToValueLookup(DirectCast(vs, XmlElementSectionBase).Id) = func
        variableToValueLookup(vs.EquationVariableName) = func
      Next

      Dim keys As List(Of String) = variableToValueLookup.Keys.ToList()
      Me._cachedMapper = Function(input)
                           ' Input keys are copied first, then each variable key is overwritten.
                           ' For example, with Id "v1", equation name "Len", paths "P1" and "P2",
                           ' and input {P2: 5}, the result is {P2: 5, v1: 5, Len: 5}; with no
                           ' matching path, v1 and Len are set to Nothing.
                           Dim returnDict As New Dictionary(Of String, Object)(input, StringComparer.InvariantCultureIgnoreCase)
                           keys.ForEach(Sub(id)
                                          returnDict(id) = variableToValueLookup(id)(input)
                                        End Sub)
                           Return returnDict
                         End Function

      Return Me._cachedMapper
    End Function
    ''' <summary>
    ''' Cache fields filled on the first call to each factory; nothing in this class clears them.
    ''' </summary>
    Private _cachedMapper As SolbeLia.Interfaces.Cad.IDocumentReferenceIterator.VariableMapper = Nothing
    Private _cachedObjectMapper As Func(Of IDictionary(Of String, Object), IDictionary) = Nothing

    '''' <summary>
    '''' <para>Provides a variable mapper that can be used
    '''' to transform a dictionary keyed by profile variable names
    '''' into a dictionary whose values are converted to the variables' data types.
    '''' </para>
    '''' <para> 
    '''' NOTE: A '.' in the input values is replaced by the decimal separator
    '''' of the current culture before numbers are parsed.
    '''' </para>
    '''' </summary>
    Public Function CreateVariableToObjectMapper() As Func(Of IDictionary(Of String, Object), IDictionary)

      ' Built once, like CreateVariableMapper, and reused afterwards.
      If Me._cachedObjectMapper IsNot Nothing Then
        Return Me._cachedObjectMapper
      End If

      Dim defaultDecimalPoint As Char = "."c
      Dim decimalPoint As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
      Dim CustomDecimalReplace As Func(Of String, String)
      ' Under a culture whose separator is "," the text "3.5" becomes "3,5", which parses as 3.5
      ' because TryParse also uses the current culture; when the separator is already "." the text
      ' is passed through unchanged.
      If CStr(defaultDecimalPoint) <> decimalPoint Then
        CustomDecimalReplace = Function(s As String)
                        Return s.Replace(defaultDecimalPoint, decimalPoint)
                      End Function
      Else
        CustomDecimalReplace = Function(s As String) s
      End If


      Dim variableToIntValueLookup As New Dictionary(Of String, Func(Of Object, Object))
      For Each vs As VariableSection In FindChildren(Of VariableSection)(Nothing)
        Dim func As Func(Of Object, Object) = Nothing
        Select Case vs.DataType
          Case VariableDataType.Integer
            func = Function(o)
                     If o Is Nothing Then
                       Return 0
                     End If

                     Dim value As Integer = 0
                     ' A failed parse leaves 0. Integer parsing rejects fractional text, so "3.5"
                     ' yields 0 rather than 3.
                     Integer.TryParse(CustomDecimalReplace(CStr(o)), value)
                     Return value
                   End Function
          Case VariableDataType.Float
            func = Function(o)
                     If o Is Nothing Then
                       Return 0.0
                     End If

                     ' Nothing yields 0.0, and unparseable text also leaves 0.
                     Dim value As Double = 0
                     Double.TryParse(CustomDecimalReplace(CStr(o)), value)
                     Return value
                   End Function
          Case VariableDataType.String
            ' Only Nothing is replaced, by String.Empty; any other object is returned unconverted.
            func = Function(o As Object) If(o Is Nothing, String.Empty, o)
        End Select

        ' Data types without a case get no converter, so their input values pass through the
        ' copied dictionary unchanged.
        If func IsNot Nothing Then
          variableToIntValueLookup(vs.EquationVariableName) = func
        End If
      Next

      Dim keys As List(Of String) = variableToIntValueLookup.Keys.ToList()
      Me._cachedObjectMapper = Function(input)
                                 Dim returnDict As IDictionary(Of String, Object) = New Dictionary(Of String, Object)(input, StringComparer.InvariantCultureIgnoreCase)
                                 keys.ForEach(Sub(key)

                                                ' Only keys present in the input are converted, so a
                                                ' missing variable produces no entry rather than a
                                                ' default 0.
                                                If input.ContainsKey(key) Then
                                                  returnDict(key) = variableToIntValueLookup(key)(input(key))
                                                End If
                                              End Sub)
                                 Return returnDict
                               End Function

      Return Me._cachedObjectMapper
    End Function
  End Class


  <CanBeCreatedByUser(False)> _
  Public Class VariableTargetSection
    Inherits UserDefinedProfileSection
    Public Sub New(parent As ProfileSection, serializedSection As Activities.Api.SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub


    Public Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
      MyBase.New()
    End Sub

    Public ReadOnly Property ParentVariable As VariableSection
      Get
        Return Me.Parent
      End Get
    End Property

    ''' <summary>
    ''' These properties read and write named typed properties, so each string must match the stored
    ''' property name.
    ''' </summary>
    <IsEditableProperty> _
    <PropertyCategory("Behavior")> _
    Public Property IsLegacyData As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("IsLegacyData").TypedValue
      End Get
      Set(value As Boolean)
        Me.TypedProperty(Of Boolean)("IsLegacyData").TypedValue = value
      End Set
    End Property

    <IsProfileSectionReference> _
    <PropertyCategory("ListSettings")> _
    Public Property Column As DataColumnSection
      Get
        Return Me.TypedProperty(Of DataColumnSection)("Column").TypedValue
      End Get
      Set(value As DataColumnSection)
        Me.TypedProperty(Of DataColumnSection)("Column").TypedValue = value
      End Set
    End Property

    <IsEditableProperty> _
    <PropertyCategory("Behavior")> _
    Public Property ValueSource As VariableValueSource
      Get
        Return Me.TypedProperty(Of VariableValueSource)("ValueSource").TypedValue
      End Get
      Set(value As VariableValueSource)
        Me.TypedProperty(Of VariableValueSource)("ValueSource").TypedValue = value
      End Set
    End Property

    Public Overrides Sub CreateChildren()
      MyBase.CreateChildren()
    End Sub

    Public Overrides Function GetHelpTopic(groupName As String) As Tuple(Of String, String)
      Select Case groupName
        Case "Behavior", "ListSettings"
          ' Built from VariableTargetSection rather than the runtime type, so every subclass gets
          ' "variabletargetsection.htm" for these two groups.
          Dim helpFileName As String = String.Format("{0}.htm", GetType(VariableTargetSection).Name.ToLowerInvariant())
          Return New Tuple(Of String, String)(helpFileName, groupName)
        Case Else
          Return MyBase.GetHelpTopic(groupName)
      End Select
    End Function

    Protected Overrides Function CreateElement() As XElement
      Dim e As New XElement(XName.Get("VariableTarget", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"))
      ' Each new target gets a fresh GUID Id and an empty CustomProperty child.
      e.Add(New XAttribute(XName.Get("Id"), Guid.NewGuid.ToString()))
      e.Add(New XElement(XName.Get("CustomProperty", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")))
      e.Add(New XAttribute(XName.Get("var", "http://www.w3.org/2000/xmlns/"), XNamespace.Get("http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")))

      Return e
    End Function

    Public Overridable ReadOnly Property ParameterPath As String
      Get
        ' Target subtypes supply the path; callers such as ResolveParameterPathToVariableSections
        ' catch this exception to skip targets that do not.
        Throw New NotImplementedException()
      End Get
    End Property

    Protected Overrides Sub ParseLegacyData()
      ' MyBase.GetType() still returns the runtime type, so the unwrapping below runs only for an
      ' object whose direct base is UserDefinedProfileSection, such as a plain
      ' VariableTargetSection; any other type uses the base parsing alone.
      If GetType(UserDefinedProfileSection) IsNot MyBase.GetType().BaseType Then
        MyBase.ParseLegacyData()
        Return
      End If

      Dim VariableSection As XElement = Element
      Dim ColumnRefAttribute As XAttribute = VariableSection.Attribute("ColumnRef")
      ' Requires a child element and an Id attribute on the wrapper; otherwise First or Remove
      ' throws.
      Dim ActualTarget As XElement = VariableSection.Elements().First()
      Dim VariableIDAttribute As XAttribute = VariableSection.Attribute("Id")
      ' Each attribute is removed before it is added to the inner target, so it moves rather than
      ' being copied. For example, VariableTarget Id a, ColumnRef c wrapping CustomProperty Id b
      ' becomes CustomProperty Id a, ColumnRef c.
      VariableIDAttribute.Remove()

      Dim ActualTargetIDAttribute As XAttribute = ActualTarget.Attribute("Id")
      If ActualTargetIDAttribute IsNot Nothing Then
        ActualTargetIDAttribute.Remove()
      End If
      ActualTarget.Add(VariableIDAttribute)

      ' An empty ColumnRef is left on the wrapper and is not moved.
      If ColumnRefAttribute IsNot Nothing AndAlso Not String.IsNullOrEmpty(ColumnRefAttribute.Value) Then
        ColumnRefAttribute.Remove()
        ActualTarget.Add(ColumnRefAttribute)
      End If

      ' The inner target leaves the wrapper, so the replacement's feature holds the target itself
      ' and not a copy of it.
      ActualTarget.Remove()
      Dim targetVariable As VariableTargetSection = Nothing

      ' An unknown local name leaves targetVariable Nothing: the section is not replaced, and only
      ' the base parsing below runs.
      Select Case ActualTarget.Name.LocalName
        Case "TemporaryVariable"
          targetVariable = ReplaceWith(Of TemporaryVariableTargetSection)(ActualTarget)
        Case "EpdmVariable"
          targetVariable = ReplaceWith(Of EpdmVariableTargetSection)(ActualTarget)
        Case "ReferencedVariable"
          targetVariable = ReplaceWith(Of ReferencedVariableTargetSection)(ActualTarget)
        Case "Attribute"
          targetVariable = ReplaceWith(Of AttributeVariableTargetSection)(ActualTarget)
        Case "CustomProperty"
          targetVariable = ReplaceWith(Of CustomPropertyVariableTargetSection)(ActualTarget)
        Case "SummaryInfo"
          targetVariable = ReplaceWith(Of SummaryInfoVariableTargetSection)(ActualTarget)
        Case "SolidWorksMaterialData"
          targetVariable = ReplaceWith(Of SolidWorksMaterialDataVariableTargetSection)(ActualTarget)
        Case "ActivityVariable"
          targetVariable = ReplaceWith(Of ActivityVariableTargetSection)(ActualTarget)
        Case "Setting"
          targetVariable = ReplaceWith(Of SettingVariableTargetSection)(ActualTarget)
      End Select

      If targetVariable IsNot Nothing Then
        ' The new typed section runs its own legacy parsing on the unwrapped element.
        targetVariable.ParseLegacyData()
      End If

      MyBase.ParseLegacyData()
    End Sub
  End Class
End Namespace
