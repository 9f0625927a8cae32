' Models one variable definition in a profile section tree. Its name, key, description, flags and
' data type are stored as named properties. It owns child sections for its type, default value,
' validations and targets; the first target in child order is the primary one, and the rest are
' secondary or flagged as legacy data. Value sources are resolved by recursively following targets
' that reference other variables. Usage is found by scanning the whole tree from the root.
' ParseLegacyData rewrites older XML into current child sections and renumbers feature indexes.
' CreateAccessor turns the data type into a reader of typed values from a selection.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
''' <summary>
''' ResolveUsedInClassifications treats Parent as the variable group, matching group-level
''' classification entries against it.
''' </summary>
<ParentSectionType(GetType(VariableGroupSection))>
Public Class VariableSection
    Inherits UserDefinedProfileSection
    Implements IVariableDefinition


    ''' <summary>
    ''' Builds the section from its serialized form under a parent; the base constructor does all
    ''' the work.
    ''' </summary>
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Wraps an existing XML element; parsing is left to the base constructor.
    ''' </summary>
    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Display text is just the Name property, so renaming a variable also changes how it is
    ''' displayed.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return Name
        End Get
    End Property

    ''' <summary>
    ''' Scans every classification variable container under Root and flattens their variables,
    ''' matching by reference. The cost grows with the whole tree on each read, and true means no
    ''' classification lists this exact instance.
    ''' </summary>
    Public ReadOnly Property IsUnused As Boolean
        Get
            For Each variable In Root.FindChildren(Of ClassificationVariableSectionBase)().SelectMany(Function(c) c.GetVariables())
                If variable Is Me Then Return False
            Next

            Return True
        End Get
    End Property

    <IsEditableProperty, PropertyCategoryAttribute("GeneralProperties")>
    Public Property Name As String
        Get
            Return [Property]("Name").Value
        End Get
        Set(value As String)
            ' Writes only on change. VB string <> treats Nothing and "" as equal, so setting ""
            ' over a missing value does not write.
            If value <> [Property]("Name").Value Then
                [Property]("Name").Value = value
            End If
        End Set
    End Property

    <PropertyCategoryAttribute("GeneralProperties"), IsEditableProperty()>
    Public Property Key As String
        Get
            Return [Property]("Key").Value
        End Get
        Set(value As String)
            ' Same change-only write as Name; the same Nothing and "" equivalence applies.
            If value <> [Property]("Key").Value Then
                [Property]("Key").Value = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Falls back to Name when Key is Nothing or empty. For example, Key "" with Name "Width" gives
    ''' "Width", while Key "W1" gives "W1".
    ''' </summary>
    Public ReadOnly Property UniqueKey As String
        Get
            Dim k = Key

            If String.IsNullOrEmpty(k) Then
                Return Name
            End If

            Return k
        End Get
    End Property

    Public ReadOnly Property EquationVariableName As String
        Get
            Dim k = UniqueKey

            ' dont allow blanks in variables names if used in a formula
            For Each c In " -.,*/\".ToCharArray()
                k = k.Replace(c, "")
            Next

            Return k
        End Get
    End Property

    <IsEditableProperty(IsMultiline:=True), PropertyCategoryAttribute("GeneralProperties")>
    Public Property Description As String
        Get
            Return [Property]("Description").Value
        End Get
        Set(value As String)
            ' Unlike Name and Key, this setter writes even when the value is unchanged.
            [Property]("Description").Value = value
        End Set
    End Property

    <IsEditableProperty, PropertyCategoryAttribute("GeneralProperties")>
    Public Property IsReadOnly As Boolean
        Get
            ' Boolean flags and the data type are stored through typed property wrappers rather
            ' than raw string values.
            Return TypedProperty(Of Boolean)("IsReadOnly").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IsReadOnly").TypedValue = value
        End Set
    End Property

    <IsEditableProperty, PropertyCategoryAttribute("GeneralProperties")>
    Public Property ExcludeInExport As Boolean
        Get
            Return TypedProperty(Of Boolean)("ExcludeInExport").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("ExcludeInExport").TypedValue = value
        End Set
    End Property

    <IsEditableProperty(), PropertyCategoryAttribute("Behavior")>
    Public Property DataType As VariableDataType
        Get
            Return TypedProperty(Of VariableDataType)("DataType").TypedValue
        End Get
        Set(value As VariableDataType)
            TypedProperty(Of VariableDataType)("DataType").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Only two kinds of primary target give a name. A custom property target returns its own
    ''' property name, while a referenced variable target defers recursively to the referenced
    ''' variable. Every other case, including no primary target or an unresolved reference, gives an
    ''' empty string.
    ''' </summary>
    Public Property PrimaryCustomPropertyName As String
        Get
            Dim pt = PrimaryTarget

            If pt IsNot Nothing AndAlso TypeOf pt Is CustomPropertyVariableTargetSection Then
                Return DirectCast(pt, CustomPropertyVariableTargetSection).PropertyName
            End If

            If pt IsNot Nothing AndAlso TypeOf pt Is ReferencedVariableTargetSection Then
                Dim rv = DirectCast(pt, ReferencedVariableTargetSection)

                If rv.Variable IsNot Nothing Then
                    Return rv.Variable.PrimaryCustomPropertyName
                End If

                Return String.Empty
            End If

            Return String.Empty
        End Get
        Set(value As String)
            ' Assignment only has an effect when the primary target is a custom property target;
            ' otherwise the value is silently ignored.
            Dim pt = PrimaryTarget

            If pt IsNot Nothing AndAlso TypeOf pt Is CustomPropertyVariableTargetSection Then
                DirectCast(pt, CustomPropertyVariableTargetSection).PropertyName = value
            End If
        End Set
    End Property


    Public ReadOnly Property VariableInputSections As IEnumerable(Of VariableInputSection)
        Get
            ' With no root section there is nothing to search, so an empty array is returned
            ' instead of failing.
            If RootSection Is Nothing Then
                Return {}
            End If

            ' Matches input sections across the whole tree by reference to this instance; the
            ' trailing Select is an identity projection.
            Return RootSection.FindChildren(Of VariableInputSection)().Where(Function(v) v.Variable Is Me).[Select](Function(v) v)
        End Get
    End Property

    Public ReadOnly Property DefaultValue As VariableDefaultValueSection
        Get
            Return FindChildren(Of VariableDefaultValueSection)().FirstOrDefault()
        End Get
    End Property

    Public ReadOnly Property ClassificationVariables As IEnumerable(Of ClassificationVariableSection)
        Get
            ' Same reference-based scan as VariableInputSections, but over classification variable
            ' entries.
            Return RootSection.FindChildren(Of ClassificationVariableSection)().Where(Function(v) v.Variable Is Me).[Select](Function(v) v)
        End Get
    End Property

    ''' <summary>
    ''' Gives Nothing when there is no immediate type child. Type instead supplies a default.
    ''' </summary>
    Public ReadOnly Property VariableTypeSection As VariableTypeSection
        Get
            Return (From vt In FindImmediateChildren(Of VariableTypeSection)()).FirstOrDefault()
        End Get
    End Property

    Public Property Type As VariableTypeSection
        Get
            ' With no type child, a new, detached TextVariableTypeSection is returned on each
            ' read. Callers get text behaviour by default, but changes to that object are not
            ' kept.
            Dim vt = (From v In FindImmediateChildren(Of VariableTypeSection)()).FirstOrDefault()

            If vt Is Nothing Then
                Return New TextVariableTypeSection
            Else
                Return vt
            End If
        End Get
        Set(value As VariableTypeSection)
            ' Compared by reference. When the current type is the detached default, it never
            ' equals the new value and has no parent, so only the AddChild step runs.
            Dim vt = Me.Type

            If vt IsNot value Then
                ' The new child is attributed to the user-defined feature above this section's
                ' CreatedByFeature. CreatedByFeature must be set, or this line throws
                ' NullReferenceException.
                Dim f = CreatedByFeature.FindParent(Of UserDefinedFeatureSection)()

                If vt.Parent IsNot Nothing Then
                    vt.Remove()
                End If

                ' AddChild receives the owning feature as a function.
                Me.AddChild(value, Function() f)
            End If
        End Set
    End Property

    Public ReadOnly Property Validations As IEnumerable(Of VariableValidationSection)
        Get
            Return FindChildren(Of VariableValidationSection)()
        End Get
    End Property

    ''' <summary>
    ''' Primary means first in child order, so reordering target children changes which one is
    ''' primary.
    ''' </summary>
    Public ReadOnly Property PrimaryTarget As VariableTargetSection
        Get
            Return FindChildren(Of VariableTargetSection)().FirstOrDefault()
        End Get
    End Property

    Public ReadOnly Property SecondaryTargets As IEnumerable(Of VariableTargetSection)
        Get
            ' Everything after the primary that is not flagged as legacy data. PrimaryTarget is
            ' re-evaluated for each candidate.
            Return FindChildren(Of VariableTargetSection)().Where(Function(vt) vt IsNot PrimaryTarget AndAlso Not vt.IsLegacyData)
        End Get
    End Property

    Public ReadOnly Property LegacyDatas As IEnumerable(Of VariableTargetSection)
        Get
            ' Unlike ResolveLegacyDatas, this includes the primary target when it is flagged as
            ' legacy.
            Return FindChildren(Of VariableTargetSection)().Where(Function(child) child.IsLegacyData)
        End Get
    End Property

    Public ReadOnly Property AllTargets As IEnumerable(Of VariableTargetSection)
        Get
            Return FindChildren(Of VariableTargetSection)()
        End Get
    End Property

    ''' <summary>
    ''' Yields the primary target and any later legacy-flagged targets. Referenced variable targets
    ''' are replaced by the referenced variable's own resolved sources, and a broken reference
    ''' yields nothing. For example, targets [Ref→B, Setting, Attribute(legacy)] with B's primary a
    ''' CustomProperty yield CustomProperty(B), then Attribute.
    ''' </summary>
    Public Iterator Function ResolveValueSources() As IEnumerable(Of VariableTargetSection)
        Dim isPrimary = True

        For Each vt In AllTargets
            ' VB Or does not short-circuit, so IsLegacyData is read for the first target as well,
            ' without changing the outcome.
            If isPrimary Or vt.IsLegacyData Then
                If TypeOf vt Is ReferencedVariableTargetSection Then
                    Dim rv = DirectCast(vt, ReferencedVariableTargetSection)
                    Dim variable = rv.Variable

                    If variable IsNot Nothing Then
                        For Each source In variable.ResolveValueSources()
                            Yield source
                        Next
                    End If
                Else
                    Yield vt
                End If
            End If

            isPrimary = False
        Next
    End Function

    ''' <summary>
    ''' Follows references through each referenced variable's primary target until a non-reference
    ''' target is reached. Returns Nothing for a broken reference, or when a referenced variable has
    ''' no targets, because TypeOf Nothing is False and Nothing is returned unchanged.
    ''' </summary>
    Public Function ResolveValueTarget(variableTargetType As VariableTargetSection) As VariableTargetSection
        If TypeOf variableTargetType Is ReferencedVariableTargetSection Then
            Dim srv = DirectCast(variableTargetType, ReferencedVariableTargetSection)

            Dim variable = srv.Variable

            If variable Is Nothing Then Return Nothing

            Return ResolveValueTarget(variable.PrimaryTarget)
        End If

        Return variableTargetType
    End Function

    ''' <summary>
    ''' Takes the primary target plus later targets that are neither legacy nor bound to a Column.
    ''' Referenced variables are expanded with ResolveValueSources, so what they contribute is their
    ''' primary and legacy targets, not their own value targets.
    ''' </summary>
    Public Iterator Function ResolveValueTargets() As IEnumerable(Of VariableTargetSection)
        Dim isPrimary = True

        For Each vt In AllTargets
            If isPrimary Or (Not vt.IsLegacyData And vt.Column Is Nothing) Then
                If TypeOf vt Is ReferencedVariableTargetSection Then
                    Dim rv = DirectCast(vt, ReferencedVariableTargetSection)
                    Dim variable = rv.Variable

                    If variable IsNot Nothing Then
                        For Each source In variable.ResolveValueSources()
                            Yield source
                        Next
                    End If
                Else
                    Yield vt
                End If
            End If

            isPrimary = False
        Next
    End Function

    ''' <summary>
    ''' Yields only legacy-flagged targets after the first. A legacy-flagged primary is skipped
    ''' here, although LegacyDatas includes it. References expand as in ResolveValueSources.
    ''' </summary>
    Public Iterator Function ResolveLegacyDatas() As IEnumerable(Of VariableTargetSection)
        Dim isPrimary = True

        For Each vt In AllTargets
            If Not isPrimary And vt.IsLegacyData Then
                If TypeOf vt Is ReferencedVariableTargetSection Then
                    Dim rv = DirectCast(vt, ReferencedVariableTargetSection)
                    Dim variable = rv.Variable

                    If variable IsNot Nothing Then
                        For Each source In variable.ResolveValueSources()
                            Yield source
                        Next
                    End If
                Else
                    Yield vt
                End If
            End If

            isPrimary = False
        Next
    End Function

    ''' <summary>
    ''' Adds to the base references one entry per validation, the type section's own references and
    ''' one entry per target. When no type child exists, Type supplies the detached text default.
    ''' </summary>
    Public Overrides Function GetReferences() As List(Of ProfileSectionReference)
        Dim l = MyBase.GetReferences()

        For Each v In Validations
            l.AddRange(ProfileSectionReference.Create(Me, v))
        Next

        l.AddRange(Type.GetReferences())

        For Each vt In AllTargets
            l.AddRange(ProfileSectionReference.Create(Me, vt))
        Next

        Return l
    End Function


    ''' <summary>
    ''' Collects classifications that list this variable directly, plus those that include its whole
    ''' parent group. Union combines the two sets, and Distinct is applied before returning.
    ''' </summary>
    Public Function ResolveUsedInClassifications() As IEnumerable(Of ClassificationSectionBase)
        If RootSection Is Nothing Then
            Return {}
        End If

        Dim classifications = From cv In RootSection.FindChildren(Of ClassificationVariableSection)()
                              Where cv.Variable Is Me
                              Select cv.FindParent(Of ClassificationSectionBase)()

        classifications = classifications.Union(From cg In RootSection.FindChildren(Of ClassificationVariableGroupSection)()
                                                Where cg.VariableGroup Is Parent
                                                Select cg.FindParent(Of ClassificationSectionBase)())

        Return classifications.Distinct()
    End Function

    ''' <summary>
    ''' Each call creates a fresh element with a new GUID Id and declares the "var" prefix for the
    ''' variable-definition namespace.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
        Dim e = New XElement(XName.Get("VariableDefinition", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"))
        e.Add(New XAttribute(XName.Get("Id"), Guid.NewGuid.ToString()))
        e.Add(New XAttribute(XNamespace.Xmlns + "var", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"))

        Return e
    End Function

    Public Overrides Function ToString() As String
        Return String.Format("Variable {0}", Name)
    End Function

    ''' <summary>
    ''' Runs in this order: base parsing, targets, default value, type, empty-element cleanup, then
    ''' renumbering of feature indexes. The renumbering relies on all child sections already
    ''' existing.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        Dim varNs As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")
        Dim defaultName = varNs.GetName("VariableDefaultValue")

        MyBase.ParseLegacyData()

        ' Each target wrapper element holds one inner element that names the target kind. The
        ' inner element is detached, given a new Id and turned into the matching section.
        Me.ParseLegacyData(Of VariableTargetSection)(Element.Elements(), Nothing, Function(e)
                                                                                       Select Case e.Name.LocalName
                                                                                           Case "PrimaryTarget", "SecondaryTarget", "LegacyData", "VariableTarget"
                                                                                               Dim columnRef = e.Attribute("ColumnRef")
                                                                                               ' A wrapper without an inner element produces no
                                                                                               ' section.
                                                                                               Dim child = e.Elements().FirstOrDefault()

                                                                                               If child Is Nothing Then
                                                                                                   Return Nothing
                                                                                               End If

                                                                                               child.Remove()
                                                                                               child.Add(New XAttribute("Id", Guid.NewGuid().ToString()))

                                                                                               ' ColumnRef moves from the wrapper onto the inner
                                                                                               ' element only when it is non-empty, so the created
                                                                                               ' section keeps its column binding.
                                                                                               If columnRef IsNot Nothing AndAlso Not String.IsNullOrEmpty(columnRef.Value) Then
                                                                                                   columnRef.Remove()
                                                                                                   child.Add(columnRef)
                                                                                               End If

                                                                                               Dim legacyTarget As VariableTargetSection = Nothing

                                                                                               ' Inner element names outside this list leave
                                                                                               ' legacyTarget as Nothing, so no section is created.
                                                                                               Select Case child.Name.LocalName
                                                                                                   Case "TemporaryVariable"
                                                                                                       legacyTarget = New TemporaryVariableTargetSection(child)
                                                                                                   Case "EpdmVariable"
                                                                                                       legacyTarget = New EpdmVariableTargetSection(child)
                                                                                                   Case "ReferencedVariable"
                                                                                                       legacyTarget = New ReferencedVariableTargetSection(child)
                                                                                                   Case "Attribute"
                                                                                                       legacyTarget = New AttributeVariableTargetSection(child)
                                                                                                   Case "Setting"
                                                                                                       legacyTarget = New SettingVariableTargetSection(child)
                                                                                                   Case "CustomProperty"
                                                                                                       legacyTarget = New CustomPropertyVariableTargetSection(child)
                                                                                                   Case "SummaryInfo"
                                                                                                       legacyTarget = New SummaryInfoVariableTargetSection(child)
                                                                                                   Case "SolidWorksMaterialData"
                                                                                                       legacyTarget = New SolidWorksMaterialDataVariableTargetSection(child)
                                                                                                   Case "ActivityVariable"
                                                                                                       legacyTarget = New ActivityVariableTargetSection(child)
                                                                                               End Select

                                                                                               Return legacyTarget
                                                                                       End Select

                                                                                       Return Nothing
                                                                                   End Function)

        ' A DefaultValue element with no content is dropped entirely. Otherwise its first child
        ' element is wrapped in a new namespaced VariableDefaultValue element with a fresh Id.
        Me.ParseLegacyData(Of VariableDefaultValueSection)(Element.Elements(), Nothing, Function(e)
                                                                                            If e.Name.LocalName = "DefaultValue" Then
                                                                                                Dim value = e.Elements().FirstOrDefault()

                                                                                                If value Is Nothing Then
                                                                                                    e.Remove()

                                                                                                    Return Nothing
                                                                                                Else
                                                                                                    Dim dv = New XElement(defaultName)
                                                                                                    dv.Add(New XAttribute(XName.Get("Id"), Guid.NewGuid.ToString()))
                                                                                                    dv.Add(New XAttribute(XNamespace.Xmlns + "var", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"))
                                                                                                    ' The value still belongs to the old element, so
                                                                                                    ' LINQ to XML adds a copy here; only the first child
                                                                                                    ' element is carried over.
                                                                                                    dv.Add(value)

                                                                                                    ' ReplaceWith keeps the new element at the position
                                                                                                    ' of the old DefaultValue element.
                                                                                                    e.ReplaceWith(dv)

                                                                                                    Return New VariableDefaultValueSection(dv)
                                                                                                End If
                                                                                            End If

                                                                                            Return Nothing
                                                                                        End Function)


        ' Only the first VariableType wrapper is considered.
        Dim vt = (From e In Element.Elements()
                  Where e.Name.LocalName = "VariableType"
                  Select e).FirstOrDefault()

        ' Detaches the element, fills in a missing or blank Id with a new GUID, then maps the
        ' element name to a type section. Unrecognised names yield Nothing.
        Dim variableTypeSecionFunc As Func(Of XElement, VariableTypeSection) =
                Function(e)
                    e.Remove()

                    Dim idAttr = e.Attribute("Id")

                    If idAttr Is Nothing Then
                        e.Add(New XAttribute(XName.Get("Id"), Guid.NewGuid().ToString()))
                    ElseIf String.IsNullOrWhiteSpace(idAttr.Value) Then
                        idAttr.Value = Guid.NewGuid().ToString()
                    End If

                    Select Case e.Name.LocalName
                        Case "Color"
                            Return New ColorVariableTypeSection(e)
                        Case "Command"
                            Return New CommandVariableTypeSection(e)
                        Case "DateTime"
                            Return New DateVariableTypeSection(e)
                        Case "DimensionLink"
                            Return New DimensionLinkVariableTypeSection(e)
                        Case "Format"
                            Return New FormatVariableTypeSection(e)
                        Case "List"
                            Return New ListVariableTypeSection(e)
                        Case "Material"
                            Return New MaterialVariableTypeSection(e)
                        Case "NumberSequence"
                            Return New NumberSequenceVariableTypeSection(e)
                        Case "Selector"
                            Return New SelectorVariableTypeSection(e)
                        Case "Text"
                            Return New TextVariableTypeSection(e)
                        Case "Toggle"
                            Return New ToggleVariableTypeSection(e)
                        Case "User"
                            Return New UserVariableTypeSection(e)
                    End Select

                    Return Nothing
                End Function

        If vt IsNot Nothing Then
            ' The wrapper is removed even when it is not converted. Its inner elements after the
            ' first are discarded with it.
            vt.Remove()

            vt = vt.Elements().FirstOrDefault()

            ' An existing type section takes precedence, so legacy type data never adds a second
            ' type child.
            If vt IsNot Nothing AndAlso Me.FindChildren(Of VariableTypeSection)().Count = 0 Then
                Me.ParseLegacyData(Of VariableTypeSection)({vt}, Nothing, variableTypeSecionFunc)
            End If
        End If

        ' if the variable element has no content convert it to a self closing xmltag,
        ' otherwise the Variable seems unused
        If Element.Elements().Count = 0 Then
            ' Nodes also covers whitespace and text nodes, which the element count above ignores.
            Element.Nodes().Remove()
        End If

        ' Feature indexes are renumbered so the type comes first at 0, then targets in child
        ' order, then all other children. For example, a type, two targets and one validation get
        ' 0, 1, 2 and 3.
        Dim childs = Children.ToList()
        Dim index = 0

        Dim varType = Me.FindChildren(Of VariableTypeSection)().FirstOrDefault()

        If varType IsNot Nothing Then
            If varType.CreatedByFeature IsNot Nothing Then
                varType.CreatedByFeature.Index = index
            End If

            ' Removing an item not in the list has no effect, so the later loops only number
            ' children not yet handled.
            childs.Remove(varType)
        End If

        For Each target In Me.FindChildren(Of VariableTargetSection)()
            index += 1

            If target.CreatedByFeature IsNot Nothing Then target.CreatedByFeature.Index = index
            childs.Remove(target)
        Next

        For Each child In childs
            index += 1

            If child.CreatedByFeature IsNot Nothing Then child.CreatedByFeature.Index = index
        Next
    End Sub

    ''' <summary>
    ''' DataType is read once here, so a later change of data type does not affect accessors already
    ''' created.
    ''' </summary>
    Public Function CreateAccessor() As Func(Of ISelection, Object)
        Dim valueFunc As Func(Of String, Object)

        Select Case DataType
            Case VariableDataType.Integer
                ' A missing value or a failed parse gives 0, because TryParse leaves its output at
                ' 0 on failure. With invariant culture, "42" gives 42 and "42.0" gives 0.
                valueFunc = Function(value)
                                If value Is Nothing Then Return 0
                                Dim i As Integer
                                Integer.TryParse(value, Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, i)

                                Return i
                            End Function

            Case VariableDataType.Float
                ' A missing value or a failed parse gives 0.0. The Float style allows a decimal
                ' point and exponent but not thousands separators, so "1.5" gives 1.5 and "1,5"
                ' gives 0.0.
                valueFunc = Function(value)
                                If value Is Nothing Then Return 0.0
                                Dim i As Double
                                Double.TryParse(value, Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, i)

                                Return i
                            End Function

            Case Else
                ' Other data types pass the raw string through, and a missing variable gives
                ' Nothing.
                valueFunc = Function(value) value
        End Select

        Return Function(vs)
                   ' The selection is looked up by this section's Id at call time, and values are
                   ' parsed on each call.
                   If vs.HasVariable(Me.Id) Then
                       Dim value = vs.VariableValue(Me.Id)

                       Return valueFunc(value)
                   Else
                       Return valueFunc(Nothing)
                   End If
               End Function
    End Function

    ''' <summary>
    ''' Explicit interface members give a read-only view of Description and Name through
    ''' IVariableDefinition.
    ''' </summary>
    Private ReadOnly Property IVariableDefinition_Description As String Implements IVariableDefinition.Description
        Get
            Return Me.Description
        End Get
    End Property

    Private ReadOnly Property IVariableDefinition_Name As String Implements IVariableDefinition.Name
        Get
            Return Me.Name
        End Get
    End Property

End Class
End Namespace
