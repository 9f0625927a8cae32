' Implements the abstract base for every node in a profile tree. Each section keeps a parent link,
' an ordered list of actual children and a pointer to its root, and lookups by Id go through the
' root's ordered map of sections. AddChild, AddAfter, MoveAfter, MoveTo and Remove keep the child
' lists and that map in step. For ordinary sections they also attach a CreateSectionFeatureSection
' record under the root's Features. Rebuild, which acts only on a root, flattens the map again,
' resolves parent links from the feature records' ParentRef values, and regroups and sorts
' children by Index. ResolveCrossReferences builds the where-used index that FindWhereUsed reads,
' and reflection caches support property discovery and the Parse, Create and AddChild factories.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library.Xml
Imports System.Threading
Imports System.Reflection
Imports System.Collections.Specialized

Namespace SolbeLia.ObveVik
    Partial Public MustInherit Class ProfileSection
        Implements IProfileSection

        ''' <summary>
        ''' Property wrappers keyed by property name, built once in the constructor from the members
        ''' marked with ProfileSectionPropertyAttribute; the Property, TypedProperty,
        ''' CacheProperties and reference walks all read this dictionary.
        ''' </summary>
        Private ReadOnly _properties As Dictionary(Of String, ProfileSectionProperty)
        ''' <summary>
        ''' Set directly by Rebuild, AddChild, AddAfter, Remove and the factories rather than
        ''' through a setter, so it can differ from the parent's _actualChildren until Rebuild
        ''' regroups children from these links.
        ''' </summary>
        Private _parent As ProfileSection
        ''' <summary>
        ''' Starts as Me, so a newly constructed section is the root of a one-section tree until
        ''' something attaches it to another root.
        ''' </summary>
        Private _root As ProfileSection
        ''' <summary>
        ''' Cache for TypeName, filled on first read.
        ''' </summary>
        Private _typeName As String
        ''' <summary>
        ''' Ordered map from section Id to section. Lookups always use the root's copy, and its
        ''' order is the order in which Rebuild walks sections. Every section starts with a map
        ''' holding just itself, and AddChild and AddAfter merge that map into the root's map.
        ''' </summary>
        Private _allSections As OrderedDictionary
        ''' <summary>
        ''' Children in display order. ProfileSectionCollection reads this field on every call, so
        ''' when Rebuild replaces the list with a sorted copy, Children sees the new list at once.
        ''' </summary>
        Private _actualChildren As List(Of ProfileSection)
        Private ReadOnly _children As ProfileSectionCollection
        ''' <summary>
        ''' Shared cache, per runtime type, of the properties carrying
        ''' ProfileSectionPropertyAttribute; CreateProperties locks it while reading and filling it.
        ''' </summary>
        Private Shared ReadOnly _propertyTypes As New Dictionary(Of Type, List(Of PropertyInfo))
        ''' <summary>
        ''' Where-used index built on the root by ResolveCrossReferences: each referenced value maps
        ''' to the references that name it. It is replaced as a whole under SyncLock Me and never
        ''' changed in place.
        ''' </summary>
        Private _whereUsed As Dictionary(Of String, IEnumerable(Of ProfileSectionReference))
        ''' <summary>
        ''' Cache of the first public generic AddChild definition found by reflection, reused by
        ''' AddChild(Type, ...) for later calls on this instance.
        ''' </summary>
        Private _addMethod As MethodInfo
        ''' <summary>
        ''' Section types whose legacy data is grouped into their parent's legacy feature instead of
        ''' receiving one of their own; GetOrCreateLegacyDataFeature checks this list by
        ''' assignability.
        ''' </summary>
        Private Shared ReadOnly _foo As IEnumerable(Of Type) = New Type() {GetType(NumberGeneratorSectionBase), GetType(DataColumnSection), GetType(DataSourceSection), GetType(VariableTargetSection), GetType(VariableInputSection), GetType(ActivitySection), GetType(ClassificationVariableSection), GetType(VariableValueSection), GetType(VariableColumnSection), GetType(TableCommandsSection)}
        ''' <summary>
        ''' Set by ParseLegacyData so its walk over the subtree runs at most once per section.
        ''' </summary>
        Private _legacyDataParsed As Boolean
        ''' <summary>
        ''' Shared cache, per section type, of the child types named by
        ''' ValidChildSectionTypeAttribute, filled on the first IsValidChildType call for that type.
        ''' </summary>
        Private Shared ReadOnly _validChildSectionTypes As New Dictionary(Of Type, List(Of Type))
        ''' <summary>
        ''' Lazy cache for DragDropBehavior; Nothing until the first read.
        ''' </summary>
        Private _dragDropBehavior As Nullable(Of SolbeLia.ObveVik.DragDropBehavior)
        ''' <summary>
        ''' Lazy cache for ValidDropTypes; Nothing until the first read.
        ''' </summary>
        Private _validDropTypes As List(Of Type)
        ''' <summary>
        ''' The feature record that created this section. It is set by AddChild, AddAfter, Parse and
        ''' ReplaceWith, and left Nothing for feature sections, built-in sections and sections added
        ''' without a RootSection.
        ''' </summary>
        Private _createdByFeature As CreateSectionFeatureSection
        ''' <summary>
        ''' Only the root's dictionary is consulted. It maps a section to the user-defined feature
        ''' that groups its legacy data, so each section gets at most one such feature.
        ''' </summary>
        Private _legacyDataFeatures As Dictionary(Of ProfileSection, UserDefinedFeatureSection)

        ''' <summary>
        ''' Class With known Command line arguments For launching 
        ''' different applications from obvevik
        ''' </summary>
        Protected Class CommandLineArgumentVariant
            ''' <summary>
            ''' Variant names used as keys in the dictionaries from GetCommandLineArgumentVariants;
            ''' GetCommandLineArguments tests the chosen variant name for the UseCadSession text.
            ''' </summary>
            Public Const [DEFAULT] As String = "Default"
            Public Const USE_CAD_SESSION As String = "UseCadSession"
            Public Const NO_CAD_SESSION As String = "NoCadSession"
            Public Const ACTIVE_DOCUMENT As String = "ForActiveDocument"
            Public Const SPECIFIC_DOCUMENT As String = "ForSpecificDocument"

            ''' <summary>
            ''' Private constructor: the class only carries constants and shared properties and is
            ''' never instantiated.
            ''' </summary>
            Private Sub New()

            End Sub


            ''' <summary>
            ''' A single variant keyed Default with no sub-options (the value is Nothing). A new
            ''' dictionary is built on each read.
            ''' </summary>
            Public Shared ReadOnly Property DefaultArguments As IDictionary(Of String, IEnumerable(Of String))
                Get
                    Return New Dictionary(Of String, IEnumerable(Of String)) From {{[DEFAULT], Nothing}}
                End Get
            End Property


            ''' <summary>
            ''' Maps each session variant to the document options it allows. With a CAD session,
            ''' either the active or a specific document can be used; without one, only a specific
            ''' document. A fresh dictionary is returned each time, so callers may change it freely.
            ''' </summary>
            Public Shared ReadOnly Property DefaultDocumentArguments As IDictionary(Of String, IEnumerable(Of String))
                Get
                    Dim Result As New Dictionary(Of String, IEnumerable(Of String))
                    Result.Add(USE_CAD_SESSION, New String() {ACTIVE_DOCUMENT, SPECIFIC_DOCUMENT})
                    Result.Add(NO_CAD_SESSION, New String() {SPECIFIC_DOCUMENT})
                    Return Result
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Read-only view over the owning section's _actualChildren. Enumeration and indexing go
        ''' straight to the live list, so they reflect adds, removes and Rebuild's re-sort without
        ''' any copying.
        ''' </summary>
        Public Class ProfileSectionCollection
            Implements IEnumerable(Of ProfileSection)

            Private ReadOnly _parent As ProfileSection

            Friend Sub New(parent As ProfileSection)
                _parent = parent
            End Sub

            ''' <summary>
            ''' Filters children by runtime type and casts them. For example, with T as
            ''' DataColumnSection, children of that type or a subtype are returned and all others
            ''' are skipped. The result is lazy and reads the live child list when enumerated.
            ''' </summary>
            Public Function AsEnumerable(Of T As ProfileSection)() As IEnumerable(Of T)
                Return Me.Where(Function(ps) TypeOf ps Is T).Select(Function(ps) CType(ps, T))
            End Function

            Public Function GetEnumerator() As IEnumerator(Of ProfileSection) Implements IEnumerable(Of ProfileSection).GetEnumerator
                Return _parent._actualChildren.GetEnumerator()
            End Function

            Private Function GetUntypedEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
                Return _parent._actualChildren.GetEnumerator()
            End Function

            ''' <summary>
            ''' Indexer by section that returns its position in the child list, or -1 when it is not
            ''' a direct child, since List.IndexOf compares references. NextSibling and
            ''' PreviousSibling step from this position.
            ''' </summary>
            Default Public ReadOnly Property Item(section As ProfileSection) As Integer
                Get
                    Return _parent._actualChildren.IndexOf(section)
                End Get
            End Property

            ''' <summary>
            ''' Indexer by position; an out-of-range index throws ArgumentOutOfRangeException, as
            ''' List indexing does.
            ''' </summary>
            Default Public ReadOnly Property Item(index As Integer) As ProfileSection
                Get
                    Return _parent._actualChildren(index)
                End Get
            End Property
        End Class

        Default Friend MustOverride Property AttributeValue(attributeName As String, Optional element As XElement = Nothing) As String

        Public MustOverride ReadOnly Property IsBuiltinSection As Boolean

        ''' <summary>
        ''' Runs the parameterless constructor first so all collections, properties and the
        ''' one-entry map exist, then sets only the parent link. The section is not added to the
        ''' parent's child list here.
        ''' </summary>
        Protected Sub New(parent As ProfileSection)
            Me.New()
            _parent = parent
        End Sub

        ''' <summary>
        ''' _actualChildren must exist before the collection wraps this section. The map is seeded
        ''' with this section under its Id, so a standalone section is a complete one-section tree
        ''' whose root is itself.
        ''' </summary>
        Protected Sub New()
            _actualChildren = New List(Of ProfileSection)
            _children = New ProfileSectionCollection(Me)
            _whereUsed = New Dictionary(Of String, IEnumerable(Of ProfileSectionReference))
            _legacyDataFeatures = New Dictionary(Of ProfileSection, UserDefinedFeatureSection)
            _properties = CreateProperties(Me, Me)
            _root = Me
            _allSections = New OrderedDictionary From {{Id, Me}}
        End Sub

        ''' <summary>
        ''' Hidden only when a creating feature exists and that feature sets HideCreatedSection;
        ''' VisibleChildren filters on this.
        ''' </summary>
        Public Overridable ReadOnly Property IsHidden As Boolean
            Get
                If CreatedByFeature Is Nothing Then
                    Return False
                End If
                Return CreatedByFeature.HideCreatedSection
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing for an unknown name instead of throwing, unlike TypedProperty.
        ''' </summary>
        Public ReadOnly Property [Property](name As String) As ProfileSectionProperty
            Get
                If Not _properties.ContainsKey(name) Then
                    Return Nothing
                End If
                Return _properties(name)
            End Get
        End Property


        ''' <summary>
        ''' Linear position of target in the root's ordered map, found by reference comparison, or
        ''' -1 when absent. AddAfter uses it to choose where new map entries are inserted.
        ''' </summary>
        Private ReadOnly Property IndexOf(target As ProfileSection) As Integer
            Get
                Dim foundIndex = 0
                For Each c As Object In _root._allSections.Values
                    If c Is target Then Return foundIndex
                    foundIndex += 1
                Next

                Return -1
            End Get
        End Property

        ''' <summary>
        ''' Throws InvalidOperationException for an unknown name, so a misspelt property name fails
        ''' at once instead of silently doing nothing.
        ''' </summary>
        Public Sub UpdatePotentialValues(propertyName As String)
            Dim prop = [Property](propertyName)
            If prop Is Nothing Then Throw New InvalidOperationException($"Property {propertyName} is not found in {Me.GetType().Name}.")

            prop.RaisePotentialValuesChanged()
        End Sub

        ''' <summary>
        ''' Throws KeyNotFoundException for an unknown name, and InvalidCastException when the
        ''' stored wrapper is not a TypedProfileSectionProperty of the requested T.
        ''' </summary>
        Public Function TypedProperty(Of T)(name As String) As TypedProfileSectionProperty(Of T)
            Return CType(_properties(name), TypedProfileSectionProperty(Of T))
        End Function

        ''' <summary>
        ''' Sort key used when Rebuild orders siblings. A section with a creating feature uses the
        ''' Index stored on that feature. Otherwise it uses IndexOf on the section's own child list,
        ''' which is -1 when the section is not in that list, so such sections sort first. OrderBy
        ''' keeps their relative order.
        ''' </summary>
        Protected Overridable ReadOnly Property Index As Integer
            Get
                If (_createdByFeature Is Nothing) Then
                    Return _actualChildren.IndexOf(Me)
                End If

                Return _createdByFeature.Index
            End Get
        End Property

        Public ReadOnly Property CreatedByFeature As CreateSectionFeatureSection
            Get
                Return _createdByFeature
            End Get
        End Property

        ''' <summary>
        ''' Defaults to the runtime type name, so two instances of the same type share an Id unless
        ''' a subclass overrides it. The Id-keyed maps keep only the first such section.
        ''' </summary>
        Public Overridable ReadOnly Property Id As String Implements IProfileSection.Id
            Get
                Return Me.GetType().Name
            End Get
        End Property

        ''' <summary>
        ''' The base version throws. AddChild calls it only when an overrideId is passed, so types
        ''' used with an overrideId need their own version.
        ''' </summary>
        Protected Overridable Sub SetId(overrideId As String)
            Throw New NotImplementedException()
        End Sub

        Public ReadOnly Property Parent As ProfileSection
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Root As ProfileSection
            Get
                Return _root
            End Get
        End Property

        ''' <summary>
        ''' Changes only this section's root pointer; descendants and the maps are left as they are.
        ''' </summary>
        Protected Sub SetRoot(theRoot As ProfileSection)
            _root = theRoot
        End Sub

        ''' <summary>
        ''' Nothing when the root is not a RootSection, as for a section detached by Remove.
        ''' </summary>
        Public ReadOnly Property RootSection As RootSection
            Get
                Return TryCast(Root, RootSection)
            End Get
        End Property

        ''' <summary>
        ''' Keeps the type name up to its last "Section". For example, DataColumnSection gives
        ''' DataColumn. A type name without "Section" makes LastIndexOf return -1, and Substring
        ''' then throws.
        ''' </summary>
        Public ReadOnly Property TypeName As String
            Get
                If _typeName Is Nothing Then
                    Dim t = GetTypeForTypeName()
                    _typeName = t.Name.Substring(0, t.Name.LastIndexOf("Section"))
                End If
                Return _typeName
            End Get
        End Property

        ''' <summary>
        ''' Overridable so a subclass can have TypeName derived from a different type than its own.
        ''' </summary>
        Protected Overridable Function GetTypeForTypeName() As Type
            Return Me.GetType()
        End Function

        ''' <summary>
        ''' Gets the property value to search for if the property is of type SearchContentProperty,
        ''' otherwise, it will return the DisplayName
        ''' </summary>
        ''' <returns>The searchable text of a property.</returns>
        Public Overridable ReadOnly Property FindContent As String
            Get
                Return DisplayName
            End Get
        End Property

        ''' <summary>
        ''' True only when the section's type declares ParentSectionTypeAttribute and none of the
        ''' listed types is assignable from the parent's runtime type. Having no parent or no
        ''' attributes counts as a valid parent.
        ''' </summary>
        Public ReadOnly Property HasWrongTypeOfParent As Boolean
            Get
                Dim myParent As ProfileSection = Parent
                If myParent Is Nothing Then Return False


                Dim parentType As Type = myParent.GetType()
                Dim validParents = Me.GetType().GetCustomAttributes(GetType(ParentSectionTypeAttribute), True)
                If validParents.Count() = 0 Then Return False

                For Each vp As ParentSectionTypeAttribute In validParents
                    If vp.ParentSectionType.IsAssignableFrom(parentType) Then
                        Return False
                    End If
                Next
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Uses a public property named Name, found by reflection on the runtime type, when there
        ''' is one; otherwise it falls back to TypeName. ToString and FindContent both rely on this.
        ''' </summary>
        Public Overridable ReadOnly Property DisplayName As String
            Get
                Dim prop = Me.GetType().GetProperty("Name")

                If prop Is Nothing Then
                    Return TypeName
                End If
                Return CType(prop.GetValue(Me), String)
            End Get
        End Property


        ''' <summary>
        ''' Only feature-created sections can report suppression here. The walk tests the creating
        ''' feature and then each FeatureSection ancestor, stopping at the first ancestor that is
        ''' not a feature. The setter does nothing in this class.
        ''' </summary>
        Public Overridable Property IsSuppressed As Boolean
            Get
                If _createdByFeature Is Nothing Then
                    Return False
                End If

                Dim section As ProfileSection = _createdByFeature
                Do
                    If section.IsSuppressed Then Return True
                    section = section.Parent
                Loop While TypeOf section Is FeatureSection
                Return False
            End Get
            Set(value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' Only a section that is its own root does any work, and every other section ignores the
        ''' call. The root reloads file-based features, rebuilds the flattened map, resolves the
        ''' parents of feature-created sections, and finally regroups and sorts every child list
        ''' from the parent links.
        ''' </summary>
        Public Overridable Sub Rebuild()
            If Me Is _root Then
                Dim showSuppressed = False
                ' When ShowSuppressedSections is on, suppressed feature-created sections stay in
                ' the map and keep their parents.
                If Me.RootSection IsNot Nothing Then showSuppressed = Me.RootSection.Profile.ShowSuppressedSections

                'reload external features first
                For Each externalFeature In FindChildren(Of FileBasedFeatureSection)().ToArray()
                    Try
                        externalFeature.Reload()
                    Catch ex As Exception
                        Throw
                    End Try
                Next

                'flatten section list and create id mapping
                Dim original = _allSections
                Dim sections As OrderedDictionary = New OrderedDictionary
                _allSections = sections
                For Each section As ProfileSection In original.Values
                    If Not sections.Contains(section.Id) Then
                        Dim prof As UserDefinedProfileSection = section.FindParent(Of UserDefinedProfileSection)
                        If prof Is Nothing Then
                            sections.Add(section.Id, section)
                        Else
                            If prof.CreatedByFeature Is Nothing OrElse Not prof.CreatedByFeature.IsEffectivelySuppressed Then
                                sections.Add(section.Id, section)
                            End If
                        End If
                    End If

                    ' After a create feature comes its created section and that section's built-in
                    ' sections, with the built-ins re-parented to it. If the feature is
                    ' effectively suppressed and suppressed sections are hidden, the created
                    ' section is taken out of the map instead.
                    If TypeOf section Is CreateSectionFeatureSection Then
                        Dim createFeature = CType(section, CreateSectionFeatureSection)
                        If createFeature.Section IsNot Nothing Then
                            If Not showSuppressed AndAlso createFeature.IsEffectivelySuppressed Then
                                If sections.Contains(createFeature.Section.Id) Then sections.Remove(createFeature.Section.Id)
                            Else
                                If Not sections.Contains(createFeature.Section.Id) Then
                                    sections.Add(createFeature.Section.Id, createFeature.Section)
                                End If

                                For Each childSection In createFeature.Section.BuiltinSections
                                    childSection._parent = createFeature.Section
                                    If Not sections.Contains(childSection.Id) Then sections.Add(childSection.Id, childSection)
                                Next
                            End If
                        End If
                        createFeature = Nothing
                    End If
                    ' Every child list is emptied here and then rebuilt from the _parent links in
                    ' the last pass, so the links are the source of truth.
                    section._actualChildren.Clear()
                Next
                ' The old map was already replaced by the new one, so clearing it affects nothing
                ' that lookups use.
                original.Clear()

                ' Parent links are resolved only when this root is a RootSection. Each created
                ' section's parent comes from its feature's ParentRef. An unknown ref is retried
                ' through ParseLegacyParentRef and written back when the converted ref is found. A
                ' suppressed section that is not shown gets no parent and falls out of the tree.
                If (Me Is Me.RootSection) Then
                    For Each sect As ProfileSection In sections.Values
                        sect._root = Me
                        If TypeOf sect Is CreateSectionFeatureSection Then
                            Dim createFeature = CType(sect, CreateSectionFeatureSection)
                            Dim section As XmlElementSectionBase = createFeature.Section
                            If section IsNot Nothing Then
                                If Not showSuppressed AndAlso createFeature.Section.IsSuppressed Then
                                    section._parent = Nothing
                                Else
                                    Dim parentRef As String = createFeature.ParentRef
                                    If (Not sections.Contains(parentRef)) Then
                                        parentRef = createFeature.Section.ParseLegacyParentRef(parentRef)
                                        If sections.Contains(parentRef) Then
                                            createFeature.ParentRef = parentRef
                                            section._parent = CType(sections.Item(parentRef), ProfileSection)
                                        End If
                                    Else
                                        section._parent = CType(sections.Item(parentRef), ProfileSection)
                                    End If
                                End If
                                createFeature = Nothing
                            End If

                        End If
                    Next
                End If

                ' In map order, each section is appended once to its parent's list, and each
                ' parent is recorded once for the sort that follows.
                Dim parents As New List(Of ProfileSection)
                For Each section As ProfileSection In sections.Values
                    If section IsNot Me Then section.Rebuild()
                    If section._parent IsNot Nothing Then
                        If Not section._parent._actualChildren.Contains(section) Then
                            section._parent._actualChildren.Add(section)
                        End If

                        If Not parents.Contains(section._parent) Then
                            parents.Add(section._parent)
                        End If
                    End If
                Next

                ' Children are sorted by Index. OrderBy is stable, so children with equal Index
                ' keep the map order they were appended in.
                For Each parent As ProfileSection In parents
                    Dim children = parent._actualChildren
                    parent._actualChildren = children.OrderBy(Function(child) child.Index).ToList()
                Next
            End If
        End Sub

        ''' <summary>
        ''' False in the base class; section types that can be launched from the command line return
        ''' True.
        ''' </summary>
        Public Overridable ReadOnly Property SupportsCommandLineApplication As Boolean
            Get
                Return False
            End Get
        End Property


        ''' <summary>
        ''' By default the document variants are offered: a CAD session with an active or specific
        ''' document, or no session with a specific document.
        ''' </summary>
        Public Overridable Function GetCommandLineArgumentVariants() As IDictionary(Of String, IEnumerable(Of String))
            Return CommandLineArgumentVariant.DefaultDocumentArguments
        End Function

        ''' <summary>
        ''' Builds argument pairs in this order: the profile path in quotes, a CAD-session flag when
        ''' the variant name contains UseCadSession, and the command name with an empty value. For
        ''' example, UseCadSession yields three pairs and NoCadSession two. This needs a RootSection
        ''' and a subclass that supplies CommandLineApplicationCommand.
        ''' </summary>
        Public Overridable Function GetCommandLineArguments(variantName As String) As IEnumerable(Of (String, String))
            Dim args As IEnumerable(Of (String, String)) = Enumerable.Empty(Of (String, String))()

            args = args.Append(New ValueTuple(Of String, String)("-profile", $"""{Me.RootSection.Profile.FullPath}"""))

            If variantName.Contains("UseCadSession") Then
                args = args.Append(New ValueTuple(Of String, String)("--use-cad-session", "True"))
            End If

            args = args.Append(New ValueTuple(Of String, String)(CommandLineApplicationCommand, String.Empty))

            Return args
        End Function

        ''' <summary>
        ''' The base version throws, so GetCommandLineArguments only works on types that override
        ''' this.
        ''' </summary>
        Public Overridable ReadOnly Property CommandLineApplicationCommand As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        ''' <summary>
        ''' Scans every ProfileSection type in this assembly. For each public property whose type
        ''' derives from Enum, it yields the pair of property type and declaring type, with
        ''' duplicate pairs removed.
        ''' </summary>
        Public Shared Function EnumeratorProfileSectionPropertyTypes() As IEnumerable(Of Tuple(Of Type, Type))
            Return GetType(ProfileSection).Assembly.GetTypes().Where(Function(t) GetType(ProfileSection).IsAssignableFrom(t)).
                                SelectMany(Function(t) t.GetProperties).
                                Select(Function(pi) New Tuple(Of Type, Type)(pi.PropertyType, pi.DeclaringType)).
                                Where(Function(t) GetType(System.Enum).IsAssignableFrom(t.Item1)).
                                Distinct
        End Function

        ''' <summary>
        ''' Transitive closure over ReadExternalReferences, driven by a stack. The result set
        ''' doubles as the visited set, so cycles end. The starting section is removed at the end,
        ''' so only other sections are returned.
        ''' </summary>
        Public Function ReadAllExternalReferences() As IEnumerable(Of ProfileSection)
            Dim result As New HashSet(Of ProfileSection)
            Dim toProcess As New Stack(Of ProfileSection)({Me})

            While toProcess.Count > 0
                Dim x = toProcess.Pop()

                If Not result.Contains(x) Then
                    result.Add(x)

                    For Each ref In x.ReadExternalReferences(CancellationToken.None)
                        toProcess.Push(ref)
                    Next
                End If
            End While

            result.Remove(Me)
            Return result
        End Function

        ''' <summary>
        ''' Finds sections holding a reference property whose expression equals this section's Id,
        ''' skipping create-feature records and sections without a parent. The query is lazy: it
        ''' scans the root map only when enumerated, and the token is checked between sections.
        ''' </summary>
        Public Function ReadExternalReferences(token As CancellationToken) As IEnumerable(Of ProfileSection)
            Dim current = Me.GetType()
            Dim subject = Me.Id
            Return EnumerateAllProfileSectionProperties(token).Where(Function(prop) prop.IsProfileSectionReference AndAlso
                                                                         prop.Section.GetType IsNot GetType(CreateSectionFeatureSection) AndAlso
                                                                         prop.Section.Parent IsNot Nothing AndAlso
                                                                         subject.Equals(prop.Expression)).
                                                                         Select(Function(prop) prop.Section)
        End Function

        ''' <summary>
        ''' Same closure as ReadAllExternalReferences, but following outgoing references from
        ''' ReadReferences, so the result is everything this section depends on directly or
        ''' indirectly.
        ''' </summary>
        Public Function ReadAllReferences() As IEnumerable(Of ProfileSection)
            Dim result As New HashSet(Of ProfileSection)
            Dim toProcess As New Stack(Of ProfileSection)({Me})

            While toProcess.Count > 0
                Dim x = toProcess.Pop()

                If Not result.Contains(x) Then
                    result.Add(x)

                    For Each ref In x.ReadReferences()
                        toProcess.Push(ref)
                    Next
                End If
            End While

            result.Remove(Me)
            Return result
        End Function

        ''' <summary>
        ''' Casts each value of the root's map, in map order; the result is lazy over the live map.
        ''' </summary>
        Public ReadOnly Property AllSections As IEnumerable(Of ProfileSection)
            Get
                Return _root._allSections.Values.Cast(Of Object)().Select(Function(s) CType(s, ProfileSection))
            End Get
        End Property

        ''' <summary>
        ''' Checks only that a first child exists instead of counting the list.
        ''' </summary>
        Public ReadOnly Property HasChildren As Boolean
            Get
                Return _children.GetEnumerator().MoveNext()
            End Get
        End Property

        ''' <summary>
        ''' Gets all the children of the given section
        ''' </summary>
        ''' <returns>An enumerable of <see cref="ProfileSection"/></returns>
        Public Overridable ReadOnly Property Children As ProfileSectionCollection
            Get
                Return _children
            End Get
        End Property

        ''' <summary>
        ''' Gets the visible children of the given section.
        ''' </summary>
        ''' <returns>An enumerable of <see cref="ProfileSection"/></returns>
        Public Overridable ReadOnly Property VisibleChildren As IEnumerable(Of ProfileSection)
            Get
                ' Lazy filter over the live child list; it is evaluated each time it is
                ' enumerated.
                Return _actualChildren.Where(Function(s) Not s.IsHidden)
            End Get
        End Property

        ''' <summary>
        ''' The walk starts at other itself, so a section counts as parent of itself; otherwise
        ''' every ancestor of other is checked.
        ''' </summary>
        Public ReadOnly Property IsParentOf(other As ProfileSection) As Boolean
            Get
                Dim myParent As ProfileSection = other
                Do While myParent IsNot Nothing
                    If myParent Is Me Then Return True
                    myParent = myParent.Parent
                Loop
                Return False

            End Get

        End Property


        ''' <summary>
        ''' Replaces all references to the oldId with the newId for
        ''' the given section id replacing.
        ''' </summary>
        ''' <param name="oldId">Old Id.</param>
        ''' <param name="newId">New Id.</param>
        Friend Sub ReplaceIds(oldId As String, newId As String)

            ' Selects built-in sections in this section's own map whose Id contains oldId as a
            ' substring, then hands each the new Id through IBuiltinSection. And does not
            ' short-circuit, so Id is read for every section.
            Dim sectionsToModify = _allSections.Values.Cast(Of ProfileSection). _
                                                Where(Function(s) s.IsBuiltinSection And s.Id.Contains(oldId)). _
                                                Select(Function(s) s)

            For Each section As IBuiltinSection In sectionsToModify
                section.UpdateId(newId)
            Next
        End Sub
        Public Overrides Function ToString() As String
            Return DisplayName
        End Function

        ''' <summary>
        ''' Discovering which properties carry the attribute is done once per runtime type under a
        ''' lock, while wrappers are created fresh on every call outside the lock. target supplies
        ''' the properties; section and element are passed to each wrapper.
        ''' </summary>
        Friend Shared Function CreateProperties(target As Object, section As ProfileSection, Optional element As XElement = Nothing) As Dictionary(Of String, ProfileSectionProperty)

            Dim properties As List(Of PropertyInfo)
            SyncLock _propertyTypes
            If _propertyTypes.ContainsKey(target.GetType) Then
                properties = _propertyTypes(target.GetType)
            Else
                properties = New List(Of PropertyInfo)
                For Each prop In target.GetType().GetProperties()
                    If prop.GetCustomAttributes(GetType(ProfileSectionPropertyAttribute), True).Count > 0 Then
                        properties.Add(prop)
                    End If
                Next
                _propertyTypes.Add(target.GetType(), properties)
            End If
            End SyncLock

            Dim result = New Dictionary(Of String, ProfileSectionProperty)
            For Each prop In properties
                result.Add(prop.Name, ProfileSectionProperty.Create(section, element, prop))
            Next
            Return result
        End Function

        ''' <summary>
        ''' Visits all children of the given type.  Stops
        ''' when visitor returns false.
        ''' </summary>
        ''' <typeparam name="T">Section Type to find</typeparam>
        ''' <param name="visitor">Visitor function.</param>
        Public Sub VisitAll(Of T As ProfileSection)(visitor As Func(Of T, Boolean))
            ' Stops as soon as the visitor returns False. FindChildren is lazy, so sections after
            ' that point are never visited at all.
            Dim enumerator = FindChildren(Of T)().GetEnumerator()
            While enumerator.MoveNext()
                If Not visitor.Invoke(enumerator.Current) Then Exit While
            End While
        End Sub

        ''' <summary>
        ''' Find the first child of the given type that returns true for the predicate
        ''' </summary>
        ''' <typeparam name="T">Section Type to find</typeparam>
        ''' <param name="p">A predicate func to select the section.</param>
        ''' <returns>The first section match that returns true.  If no match, returns the default value for the type.</returns>
        Public Function FindChild(Of T As ProfileSection)(p As Predicate(Of T)) As T
            ' Suppressed subtrees are skipped by FindChildren, so they never reach the predicate.
            ' Nothing is returned when no section matches.
            For Each section In FindChildren(Of T)()
                If p.Invoke(section) Then Return section
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Searches the profile for section with the given id.  The
        ''' id is in the Id Reference format.
        ''' </summary>
        ''' <param name="id">Id of the section to find.</param>
        ''' <param name="ignoreSuppressed">When finding the ancestor of an object, 
        ''' if the found ancestor is supressed and True, we will return the matched section
        ''' or else, if False, return nothing.</param>
        ''' <returns>The first section match with the given id.  If no match, Returns Nothing.</returns>
        Public Function FindChild(id As String, Optional ignoreSuppressed As Boolean = False) As ProfileSection
            ' Looks up the root's map. A suppressed FeatureSection is returned wherever it is. Any
            ' other suppressed section is returned only with ignoreSuppressed, without checking
            ' ancestry. Otherwise the section is returned only when this section is the section
            ' itself or one of its ancestors. Called on the root, this finds any unsuppressed
            ' mapped section.
            If String.IsNullOrEmpty(id) Then Return Nothing

            If _root._allSections.Contains(id) Then
                Dim section = CType(_root._allSections.Item(id), ProfileSection)
                If section.IsSuppressed Then
                    If TypeOf section Is FeatureSection Then Return section
                    If ignoreSuppressed Then Return section
                    Return Nothing
                End If
                Dim parent = section
                Do Until parent Is Nothing
                    If parent Is Me Then Return section
                    parent = parent.Parent
                Loop
            End If
            Return Nothing
        End Function

        '''<summary>
        ''' Searches the profile for section with the given id.  The
        ''' id is in the Id Reference format.
        ''' </summary>
        ''' <typeparam name="T">Section Type to find</typeparam>
        ''' <param name="id">Id of the section to find.</param>
        ''' <returns>The first section match with the given id.  If no match, Returns Nothing.</returns>
        Public Function FindChild(Of T As ProfileSection)(id As String) As T
            ' TryCast gives Nothing both when no section matches and when the match is of another
            ' type.
            Return TryCast(FindChild(id), T)
        End Function

        ''' <summary>
        ''' Replaces the user defined sections with the simplified section.
        ''' This method is used to remove user defined sections whose UI framework is 
        ''' no longer supported in the application.
        ''' </summary>
        ''' <typeparam name="T">Type of simplified section.</typeparam>
        ''' <returns>The replacement section of the given type.</returns>
        Friend Function ReplaceWith(Of T As UserDefinedProfileSection)(Optional element As XElement = Nothing) As T
            If Not (TypeOf Me Is UserDefinedProfileSection) Then
                Throw New InvalidOperationException("Only user defined sections can be replaced.")
            End If


            ' Builds T from the given element, or from a copy of this section's element, using T's
            ' public XElement constructor. It links the replacement to the same feature and root,
            ' then detaches this section. The creating feature must exist, and the replacement is
            ' not put into any child list here.
            Dim theRoot As ProfileSection = _root
            Dim createdByFeature As CreateSectionFeatureSection = Me.CreatedByFeature
            Dim e As XElement = If(element, New XElement(CType(Me, XmlElementSectionBase).Element))

            Dim replacement As T = CType(GetType(T).GetConstructor({GetType(XElement)}).Invoke({e}), T)
            createdByFeature.Section = replacement

            replacement._createdByFeature = createdByFeature
            replacement._root = theRoot
            Detach()
            Return replacement
        End Function


        ''' <summary>
        ''' The help file name is the runtime type name in lower case plus .htm, paired with the
        ''' group name as given.
        ''' </summary>
        Public Overridable Function GetHelpTopic(groupName As String) As Tuple(Of String, String)
            Dim file As String = $"{Me.GetType().Name.ToLowerInvariant()}.htm"
            Return New Tuple(Of String, String)(file, groupName)
        End Function


        ''' <summary>
        ''' Finds all descendants of a given type.  For 
        ''' example, all users variables would be found
        ''' as descendants of a users variable group.
        ''' </summary>
        ''' <typeparam name="T">Section type to fnd</typeparam>
        ''' <param name="selector">A predicate used to evaluate found descendent sections.</param>
        ''' <returns>An Enumerable of found descendant sections.</returns>
        Public Function FindDescendants(Of T As ProfileSection)(Optional selector As Func(Of T, Boolean) = Nothing) As IEnumerable(Of T)
            ' Recursive depth-first walk in pre-order. A suppressed section and everything below
            ' it are skipped. Matches are collected into a list at once, unlike the lazy
            ' FindChildren.
            Dim result As List(Of T) = New List(Of T)
            Dim dfs As Action(Of ProfileSection) =
                Sub(s)
                    If Not s.IsSuppressed Then
                        If TypeOf s Is T Then
                            If selector Is Nothing OrElse selector.Invoke(CType(s, T)) Then
                                result.Add(CType(s, T))
                            End If
                        End If

                        For Each c In s.Children
                            dfs.Invoke(c)
                        Next
                    End If
                End Sub

            ' Only the top level is copied with ToArray; deeper levels are walked through the live
            ' Children collection.
            For Each c In Me.Children.ToArray()
                dfs.Invoke(c)
            Next

            Return result

        End Function

        ''' <summary>
        ''' Position in the parent's child list plus one; Nothing when there is no parent or this is
        ''' the last child.
        ''' </summary>
        Public Function NextSibling() As ProfileSection
            Dim parent As ProfileSection = Me.Parent
            If parent Is Nothing Then Return Nothing
            Dim index = parent.Children(Me) + 1
            If index >= parent.Children.Count() Then
                Return Nothing
            End If
            Return parent.Children.Item(index)
        End Function

        ''' <summary>
        ''' Position in the parent's child list minus one; Nothing when there is no parent or the
        ''' position would be below zero.
        ''' </summary>
        Public Function PreviousSibling() As ProfileSection
            Dim parent = Me.Parent
            If parent Is Nothing Then Return Nothing
            Dim index = parent.Children(Me) - 1
            If index < 0 Then
                Return Nothing
            End If
            Return parent.Children.Item(index)
        End Function

        Public Function FindParentOrSelf(Of T As ProfileSection)() As T
            If TypeOf Me Is T Then Return CType(Me, T)
            Return FindParent(Of T)()
        End Function
        ''' <summary>
        ''' Checks ancestors only, never this section, and returns the nearest one of type T, or
        ''' Nothing when none matches.
        ''' </summary>
        Public Function FindParent(Of T As ProfileSection)() As T
            Dim p = Parent
            Do Until p Is Nothing
                If TypeOf p Is T Then Exit Do
                p = p.Parent
            Loop
            Return TryCast(p, T)
        End Function

        ''' <summary>
        ''' Recurses over a snapshot of the children. Subclasses that build their own children
        ''' override this; Parse and CreateChildSectionForExternalReference call it after
        ''' construction.
        ''' </summary>
        Public Overridable Sub CreateChildren()
            For Each child In Children.ToArray()
                child.CreateChildren()
            Next

        End Sub

        ''' <summary>
        ''' Resolves all cross references between sections.
        ''' </summary>
        ''' <param name="cancellationToken">Cancellation token.</param>
        Public Sub ResolveCrossReferences(cancellationToken As CancellationToken)
            ' Always runs on the root. The root visits every section, collecting its GetReferences
            ' results, and stops when cancelled. After a cancelled run the previous where-used
            ' index stays in place.
            Dim root = Me.Root
            If root IsNot Me Then
                root.ResolveCrossReferences(cancellationToken)
            Else
                Dim references As IList(Of ProfileSectionReference) = New List(Of ProfileSectionReference)

                Dim visitor As Action(Of ProfileSection) =
                    Sub(section)
                        If section Is Nothing OrElse cancellationToken.IsCancellationRequested Then Exit Sub

                        For Each reference In section.GetReferences()
                            references.Add(reference)
                        Next

                        For Each child In section.Children.ToArray()
                            If cancellationToken.IsCancellationRequested Then Exit For
                            visitor.Invoke(child)
                        Next
                    End Sub

                visitor.Invoke(Me)

                If Not cancellationToken.IsCancellationRequested Then

                    ' References with empty values are dropped and the rest are grouped by value.
                    ' For example, three references with value A and one with value B give two
                    ' entries: A with three references and B with one.
                    Dim whereUsedSelector = (From ref In references
                            Where Not String.IsNullOrEmpty(ref.Value)
                            Group ref By ref.Value Into Group)
                    Dim newWhereUsed As New Dictionary(Of String, IEnumerable(Of ProfileSectionReference))
                    For Each entry In whereUsedSelector
                        newWhereUsed.Add(entry.Value, entry.Group)
                    Next

                    ' The dictionary is swapped under the same lock FindWhereUsed takes, so
                    ' readers see either the whole old index or the whole new one.
                    SyncLock Me
                        _whereUsed = newWhereUsed
                    End SyncLock
                End If
            End If
        End Sub

        ''' <summary>
        ''' Delegates to the root, which reads its index under the lock. The result is only as fresh
        ''' as the last ResolveCrossReferences, and an empty array is returned when the Id is not
        ''' referenced.
        ''' </summary>
        Public Function FindWhereUsed(section As ProfileSection) As IEnumerable(Of ProfileSectionReference)
            Dim root = Me.Root
            If root IsNot Me Then
                Return root.FindWhereUsed(section)
            End If

            Dim whereUsed As Dictionary(Of String, IEnumerable(Of ProfileSectionReference))
            SyncLock Me
                whereUsed = _whereUsed
            End SyncLock

            If whereUsed.ContainsKey(section.Id) Then
                Return whereUsed(section.Id)
            End If
            Return New ProfileSectionReference() {}

        End Function

        ''' <summary>
        ''' The base version throws; copyable section types override it.
        ''' </summary>
        Public Overridable Function Clone() As ProfileSection
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Makes this section the root of its own tree. It removes its children recursively, leaves
        ''' its parent, moves sections created by features inside the subtree out of the old root
        ''' map, and re-adds its original children. It also removes its creating feature. A section
        ''' with neither a parent nor a creating feature throws.
        ''' </summary>
        Public Overridable Sub Remove()
            If _parent Is Nothing Then
                If _createdByFeature Is Nothing Then
                    Throw New InvalidOperationException("Section Is Not child Of another profile section.")
                End If
            Else

                ' Snapshot, because each child's Remove changes this list.
                Dim actualChildren() As ProfileSection = _actualChildren.ToArray()
                For Each child In actualChildren
                    If (child._parent IsNot Nothing OrElse child._createdByFeature IsNot Nothing) Then child.Remove()
                Next

                _parent._actualChildren.Remove(Me)
                ' The map is reset to hold only this section, starting the new tree whose root is
                ' set just below.
                _allSections.Clear()
                Dim removeKey = Me.Id
                _allSections.Add(removeKey, Me)
                Dim oldRoot = _root

                _root = Me
                _parent = Nothing


                Dim sections = Me.FindChildrenAndSelf(Of CreateSectionFeatureSection)()

                For Each feature In sections
                    If feature.Section IsNot Nothing Then
                        If feature.Section._parent IsNot Nothing Then feature.Section._parent._actualChildren.Remove(feature.Section)
                        For Each section In feature.Section.FindChildrenAndSelf(Of ProfileSection)()
                            oldRoot._allSections.Remove(section.Id)
                            If Not _root._allSections.Contains(section.Id) Then _root._allSections.Add(section.Id, section)
                            section._parent = Nothing
                        Next
                    End If
                    feature = Nothing
                Next

                ' Every child's parent link is Nothing by now, either cleared by its own Remove or
                ' already empty, so AddChild does not throw, and each child rejoins under this
                ' section in its new tree.
                For Each child In actualChildren
                    AddChild(child)
                Next

                ' Both the Id taken before detaching and the current Id are removed from the old
                ' root's map.
                oldRoot._allSections.Remove(removeKey)
                oldRoot._allSections.Remove(Me.Id)

            End If

            ' The creating feature is also removed from its own parent when it still has one.
            If _createdByFeature IsNot Nothing Then
                Dim feature = _createdByFeature
                If feature.Parent IsNot Nothing Then
                    feature.Remove()
                End If
            End If
            ' Acts only if this section is now its own root, which the detach branch above
            ' ensures.
            Rebuild()
        End Sub


        ''' <summary>
        ''' Inserts section right after other, which must be a direct child. It then links or moves
        ''' the section's feature record, renumbers sibling records, and merges the section's map
        ''' into the root map after other's subtree. Finally it resolves ParentRefs, runs Rebuild
        ''' and raises ChildSectionModified.
        ''' </summary>
        Public Overridable Sub AddAfter(other As ProfileSection, section As ProfileSection, Optional getParentFeature As Func(Of UserDefinedFeatureSection) = Nothing)
            If other.Parent IsNot Me Then Throw New InvalidOperationException($"Cannot add {section} after {other}: {other} is not child of {Me}")

            Dim index = _actualChildren.IndexOf(other)
            If index >= 0 Then
                _actualChildren.Insert(index + 1, section)
            End If

            ' Ordinary sections get a creation record only when a RootSection exists. The record
            ' is placed under the root's Features, or under the feature returned by
            ' getParentFeature when that is not Nothing, and stores Index one past other. A
            ' section that already has a record gets it moved after other's record.
            If Not (TypeOf section Is FeatureSection) AndAlso Not section.IsBuiltinSection AndAlso Me.RootSection IsNot Nothing Then
                If section._createdByFeature Is Nothing Then
                    Dim feature As CreateSectionFeatureSection
                    If getParentFeature Is Nothing Then
                        feature = Me.RootSection.Features.AddChild(Of CreateSectionFeatureSection)()
                    Else
                        Dim parentFeature = getParentFeature.Invoke()
                        If parentFeature Is Nothing Then
                            feature = Me.RootSection.Features.AddChild(Of CreateSectionFeatureSection)()
                        Else
                            feature = parentFeature.AddChild(Of CreateSectionFeatureSection)()
                        End If
                    End If

                    feature.SectionTypeName = section.GetType().Name
                    feature.Section = TryCast(section, XmlElementSectionBase)
                    feature.Target = Me
                    feature.Index = index + 1
                    section._createdByFeature = feature
                Else
                    other.CreatedByFeature.Parent.AddAfter(other.CreatedByFeature, section._createdByFeature)
                End If
            End If

            ' Each sibling's feature record gets its current list position, so Rebuild's sort
            ' reproduces this order. For example, inserting after position 1 moves the former
            ' position-2 child to 3.
            For i = 0 To _actualChildren.Count - 1
                Dim s = _actualChildren(i)
                If s._createdByFeature Is Nothing Then Continue For
                s._createdByFeature.Index = i
            Next

            ' LastSibling gives the deepest last descendant of other still in the map, so new
            ' entries land after other's whole subtree. For example, if that descendant sits at
            ' map position 6, the section's entries go to 7, 8 and so on.
            index = _root.IndexOf(other.LastSibling)

            For Each child As ProfileSection In section._allSections.Values
                If Not _root._allSections.Contains(child.Id) Then
                    index += 1

                    ' Ids already in the root map are not inserted again, but every entry still
                    ' gets its root pointer updated.
                    _root._allSections.Insert(index, child.Id, child)
                End If
                child._root = _root
            Next

            ' The parents of created sections inside the added subtree are looked up by ParentRef
            ' from the root; FindChild returns Nothing for unknown or suppressed refs.
            Dim sections = section.FindChildrenAndSelf(Of CreateSectionFeatureSection)()
            For Each createFeature In sections
                If createFeature.Section Is Nothing Then Continue For
                createFeature.Section._parent = Root.FindChild(createFeature.ParentRef)
            Next

            section._root = _root
            section._parent = Me
            Rebuild()
            OnChildSectionModified(New ProfileSectionEventArgs(section))
        End Sub

        ''' <summary>
        ''' Appends section as the last child. A section that already has a parent throws, so moving
        ''' needs MoveTo or MoveAfter, or a Remove first.
        ''' </summary>
        Public Overridable Sub AddChild(section As ProfileSection, Optional getParentFeature As Func(Of UserDefinedFeatureSection) = Nothing)

            If section._parent IsNot Nothing Then
                Throw New InvalidOperationException("Section is already child of another profile section.")
            End If

            ' Taken before the append, because afterwards LastSibling would reach into the new
            ' section.
            Dim lastSibling As ProfileSection = Me.LastSibling
            _actualChildren.Add(section)

            'connect parent refs
            Dim sections = section.FindChildrenAndSelf(Of CreateSectionFeatureSection)()
            For Each createFeature In sections
                If createFeature.Section Is Nothing Then Continue For
                createFeature.Section._parent = Root.FindChild(createFeature.ParentRef)
            Next

            section._root = _root
            section._parent = Me
            ' Ordinary sections get a creation record only when a RootSection exists. An existing
            ' record is retargeted to this section and added under the root's Features or the
            ' supplied parent feature.
            If Not (TypeOf section Is FeatureSection) AndAlso
                Not section.IsBuiltinSection AndAlso Me.RootSection IsNot Nothing Then
                If section._createdByFeature Is Nothing Then
                    Dim feature As CreateSectionFeatureSection
                    If getParentFeature Is Nothing Then
                        feature = Me.RootSection.Features.AddChild(Of CreateSectionFeatureSection)()
                    Else
                        Dim parentFeature = getParentFeature.Invoke()
                        If parentFeature Is Nothing Then
                            feature = Me.RootSection.Features.AddChild(Of CreateSectionFeatureSection)()
                        Else
                            feature = parentFeature.AddChild(Of CreateSectionFeatureSection)()
                        End If
                    End If

                    feature.SectionTypeName = section.GetType().Name
                    feature.Section = TryCast(section, XmlElementSectionBase)
                    feature.Target = Me
                    ' The position just appended, which is the last index of the child list.
                    feature.Index = _actualChildren.IndexOf(section)
                    section._createdByFeature = feature
                Else
                    section._createdByFeature.Target = Me
                    If getParentFeature Is Nothing Then
                        Me.RootSection.Features.AddChild(section._createdByFeature)
                    Else
                        getParentFeature.Invoke.AddChild(section._createdByFeature)
                    End If
                End If
            End If


            Dim index = Me.Root.IndexOf(lastSibling)
            ' The added section's own map, which holds at least the section itself, is appended to
            ' the end of the root map, and each entry's root pointer is set. Ids already present
            ' are not added again.
            For Each child As ProfileSection In section._allSections.Values
                child._root = _root
                If Not _root._allSections.Contains(child.Id) Then
                    _root._allSections.Add(child.Id, child)
                End If
            Next

            ' The event travels up the parent chain, so listeners on any ancestor are told.
            OnChildSectionModified(New ProfileSectionEventArgs(section))
        End Sub

        ''' <summary>
        ''' Returns the deepest last descendant that is in the root map, or Me when there are no
        ''' children or that descendant is not mapped. For example, for A with children B and C,
        ''' where C has child D, the result for A is D.
        ''' </summary>
        Private ReadOnly Property LastSibling As ProfileSection
            Get
                If _actualChildren.Count = 0 Then Return Me
                Dim last = _actualChildren.Last.LastSibling
                If _root._allSections.Contains(last.Id) Then Return last.LastSibling
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' With no element, a default T is created through the generic AddChild. With one element,
        ''' T is built from it using a constructor of any visibility and then attached. More than
        ''' one element throws. The selector is enumerated by Count and again by First.
        ''' </summary>
        Friend Function AddChild(Of T As {ProfileSection})(selector As IEnumerable(Of XElement)) As T
            Select Case selector.Count()
                Case 0
                    Return AddChild(Of T)()
                Case 1
                    Dim child As T = CType(GetType(T).GetConstructor(Reflection.BindingFlags.Instance Or
                                                Reflection.BindingFlags.Public Or
                                                Reflection.BindingFlags.NonPublic, Nothing,
                                                New Type() {GetType(XElement)}, Nothing).
                                Invoke(New Object() {selector.First()}), T)
                    AddChild(child)
                    Return child
                Case Else
                    Throw New InvalidOperationException("Selector returned more than one element.")
            End Select
        End Function

        ''' <summary>
        ''' Calls the first public generic AddChild definition on the runtime type, which takes
        ''' three arguments. Type.Missing lets overrideId and element take their defaults.
        ''' GetMethods without flags lists only public methods, so the Friend overload is not
        ''' considered.
        ''' </summary>
        Public Function AddChild(childSectionType As Type, getParentFeature As Func(Of UserDefinedFeatureSection)) As ProfileSection

            If _addMethod Is Nothing Then
                Dim methods = Me.GetType().GetMethods
                Dim potentialMethods = methods.Where(Function(m) m.Name = "AddChild" And m.IsGenericMethodDefinition)
                _addMethod = potentialMethods.First()
            End If

            Dim parameterTypes As Type() = {GetType(Func(Of UserDefinedFeatureSection))} 'getParentFeature
            Return CType(_addMethod.MakeGenericMethod(childSectionType).Invoke(Me, {getParentFeature, Type.Missing, Type.Missing}), ProfileSection)
        End Function

        ''' <summary>
        ''' Picks a constructor of any visibility: the parameterless one without an element, or the
        ''' one taking an XElement. T needs the matching constructor.
        ''' </summary>
        Public Overridable Function AddChild(Of T As {ProfileSection})(Optional getParentFeature As Func(Of UserDefinedFeatureSection) = Nothing, Optional overrideId As String = Nothing, Optional element As XElement = Nothing) As T
            Dim ctor As Reflection.ConstructorInfo
            If element Is Nothing Then
                ctor = GetType(T).GetConstructor(Reflection.BindingFlags.Instance Or
                                                    Reflection.BindingFlags.Public Or
                                                    Reflection.BindingFlags.NonPublic, Nothing,
                                                    New Type() {}, Nothing)
            Else
                ctor = GetType(T).GetConstructor(Reflection.BindingFlags.Instance Or
                                            Reflection.BindingFlags.Public Or
                                            Reflection.BindingFlags.NonPublic, Nothing,
                                            New Type() {GetType(XElement)}, Nothing)
            End If

            ' With no feature supplied, the new section's record goes under the nearest
            ' UserDefinedFeatureSection above this section's creating feature. A built-in section
            ' uses the creating feature of its nearest UserDefinedProfileSection. Nothing is
            ' chosen when that feature lies inside a file-based feature, and the delegate is only
            ' invoked later by AddChild.
            If getParentFeature Is Nothing Then
                Dim parentSection As ProfileSection = Me
                If parentSection.IsBuiltinSection Then parentSection = parentSection.FindParent(Of UserDefinedProfileSection)
                If parentSection IsNot Nothing AndAlso parentSection.CreatedByFeature IsNot Nothing AndAlso parentSection.CreatedByFeature.FindParent(Of FileBasedFeatureSection) Is Nothing _
                        Then getParentFeature = AddressOf parentSection.CreatedByFeature.FindParent(Of UserDefinedFeatureSection)
            End If

            Dim child As T
            If element Is Nothing Then
                child = CType(ctor.Invoke(New Object() {}), T)
            Else
                child = CType(ctor.Invoke(New Object() {element}), T)
            End If
            ' SetId runs before attaching, so the new Id is the one stored in the root map.
            If overrideId IsNot Nothing Then
                child.SetId(overrideId)
            End If
            AddChild(child, getParentFeature)
            Return child

        End Function

        ''' <summary>
        ''' Returns this section's legacy-data feature, creating and caching it in the root's
        ''' dictionary on first request. Types in _foo delegate to their parent, so they share the
        ''' parent's feature. Others get a new feature named after DisplayName, placed under the
        ''' parent's legacy feature, or under Features when there is no parent.
        ''' </summary>
        Friend Function GetOrCreateLegacyDataFeature() As UserDefinedFeatureSection
            If _root._legacyDataFeatures.ContainsKey(Me) Then
                Return _root._legacyDataFeatures(Me)
            End If

            'group nested legacy parsed sections in the same 
            'legacy feature if the child only adds information
            'to the parent and they aren't muliptle instances of itself
            For Each t In _foo
                ' Sections of these types share their parent's feature; they need a parent,
                ' because Me.Parent is called without a check.
                If t.IsAssignableFrom(Me.GetType()) Then Return Me.Parent.GetOrCreateLegacyDataFeature()
            Next

            Dim parent As ProfileSection
            If Me.Parent Is Nothing Then
                parent = Me.RootSection.Features
            Else
                parent = Me.Parent.GetOrCreateLegacyDataFeature()
            End If

            Dim feature As UserDefinedFeatureSection = parent.AddChild(Of UserDefinedFeatureSection)()
            feature.Name = DisplayName
            _root._legacyDataFeatures.Add(Me, feature)
            Return feature
        End Function

        ''' <summary>
        ''' Gives code in this assembly access to the protected, overridable parse.
        ''' </summary>
        Friend Sub ForceParseLegacyData()
            ParseLegacyData()
        End Sub

        Protected ReadOnly Property LegacyDataParsed As Boolean
            Get
                Return _legacyDataParsed
            End Get
        End Property

        ''' <summary>
        ''' Runs at most once per section. The base version only recurses into a snapshot of the
        ''' children before setting the flag.
        ''' </summary>
        Protected Overridable Sub ParseLegacyData()
            If _legacyDataParsed Then Exit Sub

            For Each child In Children.ToArray()
                child.ParseLegacyData()
            Next
            _legacyDataParsed = True
        End Sub

        ''' <summary>
        ''' t must be listed exactly: List.Contains compares types, so subclasses of a listed type
        ''' are rejected. The attribute scan is cached per section type.
        ''' </summary>
        Public Function IsValidChildType(t As Type) As Boolean
            Dim validTypes As List(Of Type)
            If _validChildSectionTypes.ContainsKey(Me.GetType()) Then
                validTypes = _validChildSectionTypes(Me.GetType())
            Else
                validTypes = New List(Of Type)
                For Each attrib As ValidChildSectionTypeAttribute In Me.GetType().GetCustomAttributes(GetType(ValidChildSectionTypeAttribute), True)
                    validTypes.Add(attrib.ChildSectionType)
                Next
                _validChildSectionTypes.Add(Me.GetType(), validTypes)
            End If

            Return validTypes.Contains(t)

        End Function

        ''' <summary>
        ''' Types that declare allowed parents with ParentSectionTypeAttribute can be copied by drag
        ''' and drop; all others have it disabled. The result is cached per instance.
        ''' </summary>
        Public Overridable ReadOnly Property DragDropBehavior As DragDropBehavior
            Get
                If _dragDropBehavior Is Nothing Then
                    Dim validParents = Me.GetType().GetCustomAttributes(GetType(ParentSectionTypeAttribute), True)
                    If validParents.Count() > 0 Then
                        _dragDropBehavior = SolbeLia.ObveVik.DragDropBehavior.CanBeCopied

                    Else
                        _dragDropBehavior = SolbeLia.ObveVik.DragDropBehavior.Disabled
                    End If
                End If
                Return _dragDropBehavior.Value
            End Get
        End Property


        ''' <summary>
        ''' gets the types of sections that can be dropped onto this section.
        ''' </summary>
        ''' <returns></returns>
        Public Overridable ReadOnly Property ValidDropTypes As IEnumerable(Of Type)
            Get
                ' Distinct child types from ValidChildSectionTypeAttribute, including inherited
                ' ones, collected once per instance.
                If _validDropTypes Is Nothing Then
                    _validDropTypes = New List(Of Type)
                    For Each attrib As ValidChildSectionTypeAttribute In Me.GetType().GetCustomAttributes(GetType(ValidChildSectionTypeAttribute), True)
                        If Not _validDropTypes.Contains(attrib.ChildSectionType) Then _validDropTypes.Add(attrib.ChildSectionType)
                    Next
                End If
                Return _validDropTypes
            End Get
        End Property

        ''' <summary>
        ''' Removes this section's Id from the root map and clears its links. Afterwards _root is
        ''' Nothing, so members that read the root fail until it is set again. Child lists are not
        ''' touched.
        ''' </summary>
        Private Sub Detach()
            _root._allSections.Remove(Me.Id)
            _parent = Nothing
            _createdByFeature = Nothing
            _root = Nothing

        End Sub

#Region "backwards compatibility"

        ''' <summary>
        ''' The base class offers no potential values.
        ''' </summary>
        Friend Overridable Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            Return Nothing
        End Function

        ''' <summary>
        ''' Compares external references in the serialized section with the existing external references.
        ''' Creates any missing sections that are referenced.
        ''' </summary>
        ''' <param name="serializedSection">
        '''     The section that was serialized from the activity parameters.
        '''     This parameter represents an instance of the current section type.
        ''' </param>
        ''' <param name="createSectionCallback">
        '''     The callback to use if a section needs to be created.
        '''     The first argument is the parent section.
        '''     The second argument is the section to create.
        ''' </param>
        Public Overridable Sub CreateExternalReferences(serializedSection As SerializedProfileSection, createSectionCallback As Action(Of ProfileSection, ProfileSection))
            Dim externalRefsBySectionType = From en In serializedSection.ExternalReferences Group By en.Name.LocalName Into Elements = Group
        End Sub


        ''' <summary>
        ''' Returns an existing section that matches the given element.
        ''' Can return Nothing.
        ''' </summary>
        ''' <param name="e">The XElement to match.</param>
        ''' <returns>The external reference section if it exists, otherwise Nothing.</returns>
        Protected Overridable Function FindEquivalentSection(e As XElement) As ProfileSection
            ' Compares e with each profile data element of the same kind, after copying it,
            ' cleaning up its namespaces and giving it e's Id so Ids never decide the match. The
            ' section for the first equal candidate is returned. Element names not listed leave no
            ' candidates, so the result is Nothing.
            Dim id As String = String.Empty
            Dim candidates As IEnumerable(Of XElement) = New XElement() {}

            Select Case e.Name.LocalName
                Case "TextFile", "XmlFile", "List", "MaterialList", "Query"
                    candidates = RootSection.Profile.Lists.Descendants()
                Case "XmlNumberGenerator"
                    candidates = RootSection.Profile.NumberGenerators.Elements()
                Case "VariableDefinition"
                    candidates = RootSection.Profile.VariableDefinitions.Descendants(XName.Get("VariableDefinition", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"))
            End Select

            For Each candidate In candidates
                ' The comparison works on a copy, so the profile's own XML is not changed.
                Dim clean = New XElement(candidate)
                XmlProcessor.RemoveNamespacePrefixes(clean)
                XmlProcessor.RemoveNamespaceDeclarations(clean)

                clean.@Id = e.@Id

                If DeepEquals(e, clean) Then
                    id = candidate.@Id
                    Exit For
                End If
            Next

            If Not String.IsNullOrEmpty(id) Then
                Return RootSection.FindChild(id)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Structural comparison: same name, the same non-namespace attributes by name and value,
        ''' and the same number of child elements, compared pairwise in order. Text content and
        ''' attribute order are not compared.
        ''' </summary>
        Private Function DeepEquals(e1 As XElement, e2 As XElement) As Boolean
            If Not e1.Name.Equals(e2.Name) Then Return False

            Dim attributes1 = From a In e1.Attributes Where Not (a.IsNamespaceDeclaration) Select a
            Dim attributes2 = From a In e2.Attributes Where Not (a.IsNamespaceDeclaration) Select a

            If attributes1.Count <> attributes2.Count Then Return False

            For Each a1 In e1.Attributes
                If a1.IsNamespaceDeclaration Then Continue For
                Dim a2 = e2.Attribute(a1.Name)
                If a2 Is Nothing OrElse Not a1.Value = a2.Value Then Return False
            Next

            Dim children1 = e1.Elements().ToArray()
            Dim children2 = e2.Elements.ToArray()
            If children1.Count <> children2.Count Then Return False

            For i = 0 To children2.Count - 1
                If Not DeepEquals(children1(i), children2(i)) Then Return False
            Next

            Return True
        End Function

        ''' <summary>
        ''' Creates a parent section that would contain the missing section
        ''' when the section element name matches the given element name.
        ''' </summary>
        ''' <param name="sectionElementName">The localName of the element.</param>
        ''' <returns>A new instance of a parent section that can contain the missing section.  Can be nothing.</returns>
        Protected Overridable Function CreateParentSectionForExternalReference(sectionElementName As String) As ProfileSection
            'Get Parent section
            Dim sectionGroup As ProfileSection = Nothing
            ' Existing groups are returned for number generators, lists and material lists.
            ' Variables, file lists and database queries get a new container section added to
            ' their group. An element name not listed returns Nothing.
            Dim parent As ProfileSection = Nothing
            Select Case sectionElementName
                Case "VariableDefinition"
                    sectionGroup = RootSection.Variables
                    parent = New UserVariableGroupSection
                Case "XmlNumberGenerator"
                    Return RootSection.NumberGenerators
                Case "TextFile", "XmlFile"
                    sectionGroup = RootSection.Lists.FileLists
                    parent = New DataFolderSection
                Case "List"
                    Return RootSection.Lists.RegularLists
                Case "MaterialList"
                    Return RootSection.Lists.MaterialLists
                Case "Query"
                    sectionGroup = RootSection.Lists.DatabaseLists
                    parent = New DatabaseConnectionSection
            End Select

            If sectionGroup IsNot Nothing Then
                sectionGroup.AddChild(parent)

            End If

            Return parent
        End Function

        ''' <summary>
        ''' Creates a child section for the given parent section that matches the localName for the given child section element.
        ''' </summary>
        ''' <param name="parentSection">The parent section.</param>
        ''' <param name="childSectionElement">The child sectionElement.</param>
        ''' <returns>the created section.</returns>
        Protected Overridable Function CreateChildSectionForExternalReference(parentSection As ProfileSection, childSectionElement As XElement) As ProfileSection
            ' Maps the element name to a section type built from the element. Its children are
            ' created before it is attached, so the whole subtree joins the parent in one
            ' AddChild.
            Dim child As ProfileSection = Nothing
            Select Case childSectionElement.Name.LocalName
                Case "VariableDefinition"
                    child = New VariableSection(childSectionElement)
                Case "XmlNumberGenerator"
                    child = New XmlNumberGeneratorSection(childSectionElement)
                Case "List"
                    child = New RegularListSection(childSectionElement)
                Case "MaterialList"
                    child = New MaterialListSection(childSectionElement)
                Case "TextFile"
                    child = New TextFileSection(childSectionElement)
                Case "XmlFile"
                    child = New XmlFileSection(childSectionElement)
                Case "Query"
                    child = New QueryListSection(childSectionElement)
            End Select

            child.CreateChildren()
            parentSection.AddChild(child)
            Return child
        End Function

#End Region


        Public Overridable Function GetReferences() As List(Of ProfileSectionReference)
            Return ProfileSectionReference.Create(Me, Me)
        End Function

        ''' <summary>
        ''' Empty when there is no RootSection. Otherwise it is the root's where-used entry for this
        ''' Id, as of the last ResolveCrossReferences.
        ''' </summary>
        Public ReadOnly Property WhereUsed As IEnumerable(Of ProfileSectionReference)
            Get
                If RootSection Is Nothing Then Return New ProfileSectionReference() {}
                Return RootSection.FindWhereUsed(Me)
            End Get
        End Property

        ''' <summary>
        ''' Sortable when at least one unsuppressed direct child is a UserDefinedProfileSection.
        ''' </summary>
        Public Overridable ReadOnly Property IsSortable As Boolean
            Get
                Return FindImmediateChildren(Of UserDefinedProfileSection)().Count > 0
            End Get
        End Property

#Region "events"
        Public Event ChildSectionModified As EventHandler(Of ProfileSectionEventArgs)
        ''' <summary>
        ''' Raised first on this section and then on each ancestor in turn, so a listener on the
        ''' root hears about changes anywhere below it.
        ''' </summary>
        Friend Overridable Sub OnChildSectionModified(e As ProfileSectionEventArgs)
            RaiseEvent ChildSectionModified(Me, e)

            Dim p As ProfileSection = Me.Parent
            If p IsNot Nothing Then p.OnChildSectionModified(e)
        End Sub

        Public Event PropertyChanged As EventHandler(Of ProfileSectionProperty)
        ''' <summary>
        ''' Raised only on this section; unlike ChildSectionModified, it is not passed on to
        ''' parents.
        ''' </summary>
        Friend Overridable Sub OnPropertyChanged(prop As ProfileSectionProperty)
            RaiseEvent PropertyChanged(Me, prop)
        End Sub


        Public Event ReferencesChanged As EventHandler
        Protected Overridable Sub OnReferencesChanged(e As EventArgs)
            RaiseEvent ReferencesChanged(Me, e)
        End Sub
#End Region

        ''' <summary>
        ''' Bank method invokes a typed constructor version of parse.
        ''' </summary>
        ''' <param name="typeName">The section type name to parse.</param>
        ''' <param name="e">The xelement to parse.</param>
        ''' <returns>The parsed section.</returns>
        Public Shared Function Parse(typeName As String, e As XElement, createdByFeature As CreateSectionFeatureSection) As XmlElementSectionBase
            ' Resolves typeName inside this assembly and this class's namespace, then builds the
            ' section from the element with a constructor of any visibility. It registers the
            ' section in the feature's root map; a duplicate Id makes OrderedDictionary.Add throw.
            ' An unknown name throws InvalidOperationException.
            Dim sectionType As Type = GetType(ProfileSection).Assembly.GetType($"{GetType(ProfileSection).Namespace}.{typeName}")
            If sectionType Is Nothing Then
                Throw New InvalidOperationException("Unknown section typename: " & typeName)
            End If

            Dim parsedSection As XmlElementSectionBase = CType(sectionType.GetConstructor(
                                                                Reflection.BindingFlags.Instance Or
                                                                Reflection.BindingFlags.Public Or
                                                                Reflection.BindingFlags.NonPublic,
                                                                Nothing, New Type() {GetType(XElement)}, Nothing).Invoke({e}), XmlElementSectionBase)

            parsedSection._createdByFeature = createdByFeature
            parsedSection._root = createdByFeature._root
            createdByFeature._root._allSections.Add(parsedSection.Id, parsedSection)

            parsedSection.CreateChildren()
            Return parsedSection
        End Function

        ''' <summary>
        ''' Uses T's simple name, so T must live directly in this class's namespace.
        ''' </summary>
        Public Shared Function Parse(Of T As XmlElementSectionBase)(e As XElement, createdByFeature As CreateSectionFeatureSection) As T
            Return CType(Parse(GetType(T).Name, e, createdByFeature), T)
        End Function

        ''' <summary>
        ''' Type.GetType is given no assembly name, so only the calling assembly and the core
        ''' library are searched, and only public constructors are used. A blank Id, or one equal to
        ''' TempId, is replaced by a new Guid. Only the parent link is set; the section is not added
        ''' to any child list or map.
        ''' </summary>
        Public Shared Function Create(sectionTypeName As String, parent As ProfileSection, e As XElement, createdByFeature As FeatureSection) As XmlElementSectionBase
            Dim sectionType = Type.GetType($"{GetType(ProfileSection).Namespace}.{sectionTypeName}")

            If sectionType IsNot Nothing Then
                Dim instance As XmlElementSectionBase = Nothing
                If e Is Nothing Then
                    instance = CType(sectionType.GetConstructor(New Type() {}).Invoke(New Object() {}), XmlElementSectionBase)
                Else
                    instance = CType(sectionType.GetConstructor(New Type() {GetType(XElement)}).Invoke({e}), XmlElementSectionBase)
                End If

                If String.IsNullOrEmpty(instance.Element.@Id) OrElse instance.Element.@Id.Equals("TempId") Then instance.Element.@Id = Guid.NewGuid().ToString()

                instance._parent = parent
                Return instance

            Else
                Throw New InvalidOperationException(String.Format("Failed to instantiate type {0}", sectionTypeName))
            End If
        End Function

        ''' <summary>
        ''' Pre-order depth-first walk over the live child lists, suppressed sections included.
        ''' </summary>
        Public Overridable Sub EnumerateChildren(callback As Action(Of ProfileSection))
            For Each child In _actualChildren
                callback.Invoke(child)
                child.EnumerateChildren(callback)
            Next
        End Sub


        ''' <summary>
        ''' Only children assignable to T reach the callback, but the walk still goes down through
        ''' children that do not match.
        ''' </summary>
        Public Overridable Sub EnumerateChildren(Of T As {ProfileSection})(callback As Action(Of T))
            For Each child In Children
                If GetType(T).IsAssignableFrom(child.GetType()) Then callback.Invoke(CType(child, T))
                child.EnumerateChildren(Of T)(callback)
            Next
        End Sub

        ''' <summary>
        ''' Moves this section to just after other, under other's parent. For non-feature sections,
        ''' the creation record is retargeted and every sibling record renumbered. The map entry is
        ''' placed right after other: if other is at position 3 once this entry is removed, the loop
        ''' ends with 4. The descendants' entries stay where they are.
        ''' </summary>
        Public Overridable Sub MoveAfter(other As ProfileSection)
            _parent._actualChildren.Remove(Me)
            _parent = other._parent
            Dim index = _parent._actualChildren.IndexOf(other)
            _parent._actualChildren.Insert(index + 1, Me)
            If Not (TypeOf Me Is FeatureSection) Then
                Me.CreatedByFeature.Target = _parent
                Me.CreatedByFeature.Index = index + 1
                For i = 0 To _parent._actualChildren.Count - 1
                    Dim s = _parent._actualChildren(i)
                    If s._createdByFeature Is Nothing Then Continue For
                    s._createdByFeature.Index = i
                Next
            End If

            _root._allSections.Remove(Me.Id)
            index = 0
            For Each section In _root._allSections.Values
                index += 1
                If section Is other Then Exit For
            Next
            _root._allSections.Insert(index, Me.Id, Me)

        End Sub

        ''' <summary>
        ''' Appends this section to newParent. The map entry goes right after newParent's previous
        ''' last child, or after newParent when it had none, and that child's own descendants are
        ''' not considered. Non-feature sections need a creation record, which is retargeted.
        ''' </summary>
        Public Overridable Sub MoveTo(newParent As ProfileSection)
            _parent._actualChildren.Remove(Me)
            _parent = newParent
            Dim lastSibling = _parent._actualChildren.LastOrDefault()
            If lastSibling Is Nothing Then lastSibling = newParent
            _parent._actualChildren.Add(Me)
            If Not (TypeOf Me Is FeatureSection) Then
                Me.CreatedByFeature.Target = newParent
                Me.CreatedByFeature.Index = _parent._actualChildren.IndexOf(Me)
            End If
            _root._allSections.Remove(Me.Id)

            Dim index = 0
            For Each section In _root._allSections.Values
                index += 1
                If section Is lastSibling Then Exit For
            Next
            _root._allSections.Insert(index, Me.Id, Me)


        End Sub

        ''' <summary>
        ''' Checks the root's map, so any section in the tree can be asked.
        ''' </summary>
        Public Function SectionExists(oldId As String) As Boolean
            Return _root._allSections.Contains(oldId)
        End Function

        Private Sub ProfileSection_ReferencesChanged(sender As Object, e As EventArgs) Handles Me.ReferencesChanged

        End Sub

        Friend Overridable Function FindMissingReference(value As String) As ProfileSection
            Return Nothing
        End Function

        ''' <summary>
        ''' Asks each property wrapper of this section to cache its current value.
        ''' </summary>
        Friend Sub CacheProperties()
            For Each prop In _properties.Values
                prop.CacheValue()
            Next
        End Sub

        ''' <summary>
        ''' Yields the non-Nothing values of public instance properties typed as
        ''' BuiltinProfileSection, in reflection order. Rebuild uses this to attach built-ins under
        ''' their created section.
        ''' </summary>
        Public ReadOnly Iterator Property BuiltinSections As IEnumerable(Of BuiltinProfileSection)
            Get
                For Each prop In Me.GetType().GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
                    If GetType(BuiltinProfileSection).IsAssignableFrom(prop.PropertyType) Then
                        Dim section = CType(prop.GetValue(Me), BuiltinProfileSection)
                        If section IsNot Nothing Then Yield section
                    End If
                Next
            End Get
        End Property

        ''' <summary>
        ''' Lists each key of the root map with the Id the section now reports, so the two can be
        ''' compared.
        ''' </summary>
        Private ReadOnly Iterator Property DebugRootSections As IEnumerable(Of Tuple(Of String, String, ProfileSection))
            Get
                For Each key As String In _root._allSections.Keys
                    Dim section = CType(_root._allSections(key), ProfileSection)
                    Yield New Tuple(Of String, String, ProfileSection)(key, section.Id, section)
                Next
            End Get
        End Property

        ''' <summary>
        ''' Ancestors from nearest to farthest, excluding this section.
        ''' </summary>
        Public Iterator Function Parents() As IEnumerable(Of ProfileSection)
            Dim current = Parent
            Do While current IsNot Nothing
                Yield current
                current = current.Parent
            Loop
        End Function

        ''' <summary>
        ''' This section first, then its ancestors from nearest to farthest.
        ''' </summary>
        Public Iterator Function ParentsAndSelf() As IEnumerable(Of ProfileSection)
            Dim current As ProfileSection = Me
            Do While current IsNot Nothing
                Yield current
                current = current.Parent
            Loop
        End Function

        ''' <summary>
        ''' Copies the root map and each property dictionary before yielding, so callers can change
        ''' sections while enumerating. Cancellation is checked between sections.
        ''' </summary>
        Private Iterator Function EnumerateAllProfileSectionProperties(token As CancellationToken) As IEnumerable(Of ProfileSectionProperty)
            For Each section In _root._allSections.Values.Cast(Of ProfileSection)().ToArray()
                If token.IsCancellationRequested Then Exit For
                For Each prop In section._properties.Values.Cast(Of ProfileSectionProperty)().ToArray()
                    Yield prop
                Next
            Next
        End Function

        ''' <summary>
        ''' Outgoing references: reference properties with a non-empty value that names an Id in the
        ''' root map. Values that match no section are skipped.
        ''' </summary>
        Public Iterator Function ReadReferences() As IEnumerable(Of ProfileSection)
            Dim references = _properties.Values.Where(Function(prop) prop.IsProfileSectionReference AndAlso Not String.IsNullOrEmpty(prop.Value))
            If references.Count() = 0 Then Exit Function

            For Each prop In references
                If _root._allSections.Contains(prop.Value) Then
                    Yield CType(_root._allSections(prop.Value), ProfileSection)
                End If
            Next
        End Function

        ''' <summary>
        ''' Non-generic search by assignability. Suppressed children and their subtrees are skipped,
        ''' results come in pre-order, and the live Children collection is enumerated without a
        ''' snapshot.
        ''' </summary>
        Public Iterator Function FindChildren(t As Type) As IEnumerable(Of ProfileSection)
            For Each child In Children
                If child.IsSuppressed Then Continue For
                If t.IsAssignableFrom(child.GetType()) Then Yield child
                For Each descendant In child.FindChildren(t)
                    Yield descendant
                Next
            Next
        End Function

        ''' <summary>
        ''' Yields nothing at all when this section is suppressed. Otherwise it yields this section,
        ''' if it matches, ahead of its matching descendants.
        ''' </summary>
        Public Iterator Function FindChildrenAndSelf(Of T As ProfileSection)(Optional selector As Func(Of T, Boolean) = Nothing) As IEnumerable(Of T)
            If IsSuppressed Then Exit Function

            If TypeOf Me Is T AndAlso (selector Is Nothing OrElse selector.Invoke(CType(Me, T))) Then
                Yield CType(Me, T)
            End If

            For Each child In FindChildren(Of T)(selector)
                Yield child
            Next
        End Function

        ''' <summary>
        ''' A snapshot is taken at each level, so children may change during enumeration. Suppressed
        ''' subtrees are skipped, and children that do not match are still searched below.
        ''' </summary>
        Public Iterator Function FindChildren(Of T As ProfileSection)(Optional selector As Func(Of T, Boolean) = Nothing) As IEnumerable(Of T)
            For Each child In Children.ToArray()
                If child.IsSuppressed Then Continue For

                If TypeOf child Is T Then
                    Dim typedChild = CType(child, T)
                    If selector Is Nothing OrElse selector.Invoke(typedChild) Then Yield typedChild
                End If

                For Each descendant In child.FindChildren(Of T)(selector)
                    Yield descendant
                Next
            Next
        End Function

        ''' <summary>
        ''' Direct children only: suppressed children, other types and children rejected by the
        ''' selector are skipped, and there is no recursion.
        ''' </summary>
        Public Iterator Function FindImmediateChildren(Of T As ProfileSection)(Optional selector As Func(Of T, Boolean) = Nothing) As IEnumerable(Of T)
            For Each child In Children.ToArray()
                If child.IsSuppressed OrElse Not TypeOf child Is T Then Continue For

                Dim typedChild = CType(child, T)
                If selector IsNot Nothing AndAlso Not selector.Invoke(typedChild) Then Continue For

                Yield typedChild
            Next
        End Function

    End Class
End Namespace
