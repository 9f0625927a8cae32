' Represents a feature that creates another profile section, which it wraps as the single child of
' its own XML element. The wrapped section is parsed from that child element, using
' SectionTypeName to choose its class. Assigning a new section replaces the child and updates the
' type name. GetPotentialParents maps SectionTypeName to candidate parent sections, walking the
' root tree with AddSectionsOfType. GetPotentialValuesFor offers Target candidates taken from
' ParentSectionType attributes. Serialization, reference gathering, FindContent and ToString all
' pass through to the wrapped section when there is one.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    <CanBeCreatedByUser(False)>
    Public Class CreateSectionFeatureSection
        Inherits FeatureSection
#Region "Constructors"

        Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)

        End Sub
        ''' <summary>
        ''' The type name is read from e before e is reused to hold the first child of Element. If
        ''' there is no child, _section stays Nothing, and the Section getter will try again on each
        ''' access.
        ''' </summary>
        Sub New(e As XElement)
            MyBase.New(e)

            Dim typeName = e.@SectionTypeName
            e = Element.Elements.FirstOrDefault()
            If e IsNot Nothing Then
                _section = ProfileSection.Parse(typeName, e, Me)
            End If

        End Sub
        Public Sub New()
        End Sub

#End Region
#Region "Overrides"

        ''' <summary>
        ''' Search content comes from the wrapped section when one exists, so a search matches what
        ''' the feature creates rather than the feature itself.
        ''' </summary>
        Public Overrides ReadOnly Property FindContent As String
            Get
                Dim s = Section
                If s Is Nothing Then
                    Return MyBase.FindContent
                End If
                Return s.FindContent
            End Get
        End Property

#End Region

        ''' <summary>
        ''' The short type name is qualified with ProfileSection's namespace, so "CommandSection"
        ''' becomes "&lt;that namespace&gt;.CommandSection". Type.GetType returns Nothing when the
        ''' name does not resolve.
        ''' </summary>
        Public ReadOnly Property SectionType As Type
            Get
                Return Type.GetType(String.Format("{0}.{1}", GetType(ProfileSection).Namespace, SectionTypeName))
            End Get
        End Property

        <ProfileSectionProperty>
        Public Property SectionTypeName As String
            Get
                Return [Property]("SectionTypeName").Value
            End Get
            Set(value As String)
                [Property]("SectionTypeName").Value = value
            End Set
        End Property

#Region "Target"
        <IsParentSectionReference("Parent")>
        <PropertyCategory("Behavior")>
        Public Property Target As ProfileSection
            Get
                Return TypedProperty(Of ProfileSection)("Target").TypedValue
            End Get
            Set(value As ProfileSection)
                TypedProperty(Of ProfileSection)("Target").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' TargetRef and ParentRef both read and write the same "Target" entry, so they are two
        ''' names for one raw reference string.
        ''' </summary>
        Public Property TargetRef As String
            Get
                Return [Property]("Target").Value
            End Get
            Set(value As String)
                [Property]("Target").Value = value
            End Set
        End Property

        Public Property ParentRef As String
            Get
                Return [Property]("Target").Value
            End Get
            Set(value As String)
                [Property]("Target").Value = value
            End Set
        End Property

#End Region
#Region "Index"
        <ProfileSectionProperty>
        <PropertyCategory("Behavior")>
        <IsEditableProperty>
        Public Property Index As Integer
            Get
                ' An empty raw value reports -1, which keeps an unset index distinct from an
                ' explicit 0.
                Dim typedProp = TypedProperty(Of Integer)("Index")
                If String.IsNullOrEmpty(typedProp.Value) Then Return -1
                Return typedProp.TypedValue
            End Get
            Set(value As Integer)
                TypedProperty(Of Integer)("Index").TypedValue = value
            End Set
        End Property
#End Region
        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property HideCreatedSection As Boolean
            Get
                Return TypedProperty(Of Boolean)("HideCreatedSection").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("HideCreatedSection").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Only the "Target" property gets a custom list of choices; every other property falls
        ''' through to the base implementation.
        ''' </summary>
        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            ' The lambda calls itself through its own variable. A type counts as user defined if
            ' it derives from UserDefinedProfileSection, or if the parent type named by its first
            ' ParentSectionType attribute counts as user defined. The recursion ends at a type
            ' that has no such attribute.
            Dim isUserDefinedType As Func(Of Type, Boolean) =
                Function(candidateType As Type) As Boolean
                    If GetType(UserDefinedProfileSection).IsAssignableFrom(candidateType) Then
                        Return True
                    End If
                    Dim attrs = candidateType.GetCustomAttributes(GetType(ParentSectionTypeAttribute), True)
                    If attrs.Count() = 0 Then
                        Return False
                    End If
                    Dim parentType = DirectCast(attrs.First(), ParentSectionTypeAttribute).ParentSectionType
                    Return isUserDefinedType(parentType)
                End Function

            If prop.PropertyInfo.Name = "Target" Then
                Dim list As New List(Of ProfileSection)
                ' The type is looked up in ProfileSection's own assembly, unlike SectionType,
                ' which uses Type.GetType.
                Dim t = GetType(ProfileSection).Assembly.GetType(String.Format("{0}.{1}", GetType(ProfileSection).Namespace, SectionTypeName))
                ' Only classification types and user-defined types get Target candidates; for any
                ' other type, or for a name that does not resolve, the result is empty. Because
                ' VB's Or does not short-circuit, isUserDefinedType runs even when the first test
                ' is already true.
                If t IsNot Nothing AndAlso (GetType(ClassificationSectionBase).IsAssignableFrom(t) Or isUserDefinedType(t)) Then
                    ' Every ParentSectionType attribute contributes candidates, not only the
                    ' first, so the same section can be added twice; Distinct removes the
                    ' duplicates.
                    For Each attr As ParentSectionTypeAttribute In t.GetCustomAttributes(GetType(ParentSectionTypeAttribute), True)
                        list.AddRange(Root.FindChildren(attr.ParentSectionType))
                    Next
                End If
                Return list.Distinct()
            End If
            Return MyBase.GetPotentialValuesFor(prop)

        End Function

        ''' <summary>
        ''' Fixed containers are returned as a one-element array. Nested parent types are collected
        ''' from a subtree with AddSectionsOfType. Any name not listed here gets an empty array.
        ''' </summary>
        Public Overrides Function GetPotentialParents() As IEnumerable(Of ProfileSection)
            Select Case SectionTypeName
                Case "CommandSection"
                    Dim list As New List(Of ProfileSection)
                    AddSectionsOfType(RootSection.Modes, GetType(VariableInputSection), list)
                    Return list
                Case "UserDefinedModeSection", "PropertiesModeSection"
                    Return {RootSection.Modes}
                Case "UserInterfaceSection"
                    Dim list As New List(Of ProfileSection)
                    AddSectionsOfType(RootSection.Modes, GetType(UserInterfacesSection), list)
                    Return list
                Case "TabsSection"
                    Dim list As New List(Of ProfileSection)
                    AddSectionsOfType(RootSection.Modes, GetType(UserInterfaceSection), list)
                    Return list
                Case "TabSection"
                    Dim list As New List(Of ProfileSection)
                    AddSectionsOfType(RootSection.Modes, GetType(TabsSection), list)
                    Return list
                Case "GroupBoxSection"
                    Dim list As New List(Of ProfileSection)
                    AddSectionsOfType(RootSection.Modes, GetType(UserInterfaceSection), list)
                    AddSectionsOfType(RootSection.Modes, GetType(TabSection), list)
                    Return list
                Case "VariableInputSection"
                    Dim list As New List(Of ProfileSection)
                    AddSectionsOfType(RootSection.Modes, GetType(GroupBoxSection), list)
                    Return list
                Case "ItemTableSection"
                    Dim list As New List(Of ProfileSection)
                    AddSectionsOfType(RootSection.Modes, GetType(TableViewsSection), list)
                    Return list
                Case "ClassificationSection"
                    Dim list As New List(Of ProfileSection)
                    AddSectionsOfType(RootSection.Modes, GetType(ClassificationSectionBase), list)
                    Return list
                Case "UserVariableGroupSection"
                    Return {RootSection.Variables}
                Case "VariableSection"
                    ' Only the direct children of Variables are offered, not deeper descendants.
                    Return RootSection.Variables.Children
                Case "RegularListSection"
                    Return {RootSection.Lists.RegularLists}
                Case "DataFolderSection"
                    Return {RootSection.Lists.FileLists}
                Case "TextFileSection", "XmlFileSection"
                    Dim list As New List(Of ProfileSection)
                    AddSectionsOfType(RootSection.Lists, GetType(DataFolderSection), list)
                    Return list
                Case "DatabaseConnectionSection"
                    Return {RootSection.Lists.DatabaseLists}
                Case "QueryListSection"
                    Dim list As New List(Of ProfileSection)
                    AddSectionsOfType(RootSection.Lists, GetType(DatabaseConnectionSection), list)
                    Return list
                Case "MaterialListSection"
                    Return {RootSection.Lists.MaterialLists}
                Case "HttpConnectionSection"
                    Return {RootSection.Lists.HttpLists}
                Case "JsonHttpListSection"
                    Dim list As New List(Of ProfileSection)
                    AddSectionsOfType(RootSection.Lists, GetType(HttpConnectionSection), list)
                    Return list
                Case "XmlNumberGeneratorSection"
                    Return {RootSection.NumberGenerators}
                Case "FileNameDefinitionSection"
                    Return {RootSection.FileNames}
                Case "DirectoryNameDefinitionSection"
                    Return {RootSection.DirectoryNames}
                Case "EpdmVaultSection"
                    Return {RootSection.Connections}
                Case "EpdmCommandDefinition"
                    Dim list As New List(Of ProfileSection)
                    AddSectionsOfType(RootSection.Connections, GetType(EpdmCommandsSection), list)
                    Return list
                Case "EpdmHookSection"
                    Dim list As New List(Of ProfileSection)
                    AddSectionsOfType(RootSection.Connections, GetType(EpdmHooksSection), list)
                    Return list
                Case "EpdmTaskSection"
                    Dim list As New List(Of ProfileSection)
                    AddSectionsOfType(RootSection.Connections, GetType(EpdmTasksSection), list)
                    Return list
                Case "EpdmCardButtonSection"
                    Dim list As New List(Of ProfileSection)
                    AddSectionsOfType(RootSection.Connections, GetType(EpdmCardButtonsSection), list)
                    Return list

                ' All ActivityTypeSection nodes under the whole root are collected first. If the
                ' wrapped section is an ActivitySection, only the nodes whose ActivityType equals
                ' its Type are kept; if not, all of them stay. The loop runs over a ToArray copy
                ' so that calling Remove does not invalidate the enumeration.
                Case "ActivitySection"
                    Dim list As New List(Of ProfileSection)
                    AddSectionsOfType(RootSection, GetType(ActivityTypeSection), list)
                    For Each s As ActivityTypeSection In list.ToArray
                        Dim ctx = TryCast(Section, ActivitySection)
                        If ctx IsNot Nothing AndAlso Not s.ActivityType.Equals(ctx.Type) Then
                            list.Remove(s)
                        End If
                    Next
                    Return list

            End Select
            Return New ProfileSection() {}
        End Function

        ''' <summary>
        ''' Performs a pre-order depth-first walk that includes s itself when it matches, and keeps
        ''' descending below matches, so nested matches are also added, parents before children.
        ''' </summary>
        Private Shared Sub AddSectionsOfType(s As ProfileSection, t As Type, list As List(Of ProfileSection))
            If t.IsAssignableFrom(s.GetType) Then
                list.Add(s)
            End If
            For Each c In s.Children
                AddSectionsOfType(c, t, list)
            Next
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:CreateSectionFeature Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        Friend Overrides Function GetElementToSerialize() As XElement
            ' The created section's element, when there is one, is appended after the base element
            ' is built, so it is serialized as a child.
            Dim ele = MyBase.GetElementToSerialize
            Dim xml = Section
            If xml IsNot Nothing Then
                ele.Add(xml.GetElementToSerialize)
            End If
            Return ele
        End Function

        Private _section As XmlElementSectionBase

        ''' <summary>
        ''' The section is parsed lazily from the first child element and cached in _section.
        ''' </summary>
        Public Property Section As XmlElementSectionBase
            Get
                If _section Is Nothing Then
                    Dim ele = Element.Elements.FirstOrDefault
                    If ele Is Nothing Then
                        _section = Nothing
                    Else
                        _section = ProfileSection.Parse(SectionTypeName, ele, Me)
                    End If
                End If
                Return _section
            End Get
            Set(value As XmlElementSectionBase)
                _section = value
                ' All existing children are removed before the new element is added, so the
                ' feature never holds more than one wrapped section. Setting Nothing clears the
                ' children but leaves SectionTypeName as it was.
                For Each e In Element.Elements.ToArray
                    e.Remove()
                Next

                If value IsNot Nothing Then
                    ' Only the short class name is stored, which is what SectionType and
                    ' GetPotentialValuesFor later qualify with the namespace.
                    Element.@SectionTypeName = value.GetType.Name
                    Element.Add(value.Element)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Walks up the Parent chain, but only while each parent is itself a FeatureSection,
        ''' looking for an enclosing ExternalFeatureSection. If one is found, e's Id is replaced
        ''' with the value from its GetReplacedId; otherwise e is left untouched.
        ''' </summary>
        Friend Sub GenerateNewId(e As XElement)
            Dim fs As FeatureSection = Me
            Do While fs IsNot Nothing
                If TypeOf fs Is ExternalFeatureSection Then
                    Exit Do
                End If
                fs = TryCast(fs.Parent, FeatureSection)
            Loop
            If fs IsNot Nothing Then
                e.@Id = DirectCast(fs, ExternalFeatureSection).GetReplacedId(e.@Id)
            End If
        End Sub

        Protected Overrides Sub ParseLegacyData()
            MyBase.ParseLegacyData()

            ' Only writes a legacy Target reference that contains "@" to Trace; the section's data
            ' is not changed here.
            Dim pRef = ParentRef
            If Not String.IsNullOrEmpty(pRef) AndAlso pRef.Contains("@") Then
                Trace.WriteLine(pRef)
            End If

        End Sub

        ''' <summary>
        ''' References from the wrapped section are added only while this feature is not effectively
        ''' suppressed, so a suppressed feature reports just the base references.
        ''' </summary>
        Public Overrides Function GetReferences() As List(Of ProfileSectionReference)
            Dim l = MyBase.GetReferences()
            If Not IsEffectivelySuppressed Then
                Dim s = Section
                If s IsNot Nothing Then
                    l.AddRange(s.GetReferences)
                End If
            End If
            Return l
        End Function

        Public Overrides Function ToString() As String
            ' This reads the field rather than the Section property, so ToString never triggers
            ' parsing; a section that has not been parsed yet shows the base text.
            If _section Is Nothing Then
                Return MyBase.ToString
            End If
            Return String.Format("Create {0}", _section)
        End Function

        Public Overrides Function Clone() As ProfileSection
            ' DirectCast throws InvalidCastException if the base clone is not a
            ' CreateSectionFeatureSection.
            Return DirectCast(MyBase.Clone, CreateSectionFeatureSection)
        End Function

    End Class
End Namespace
