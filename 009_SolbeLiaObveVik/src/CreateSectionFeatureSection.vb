' Represents a feature that creates another profile section. It stores the type name of the new
' section, a Target, an Index and a hide flag, and carries the section itself as the single child
' element of its XML element. The child is parsed eagerly when the feature is built from XML, or
' lazily by the Section getter, and it is appended again when serializing. GetPotentialParents and
' GetPotentialValuesFor both depend on SectionTypeName, so an unset or unknown name yields no
' candidates.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(False)>
Public Class CreateSectionFeatureSection
    Inherits FeatureSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)

        ' The type name comes from the incoming element's attribute, while the child is read from
        ' Element as the base constructor set it up; parsing here means Section is already filled
        ' after construction whenever a child exists.
        Dim typeName As String = e.@SectionTypeName
        Dim se As XElement = Element.Elements.FirstOrDefault
        If se IsNot Nothing Then
            _section = ProfileSection.Parse(typeName, se, Me)
        End If
    End Sub

    Public Sub New()

    End Sub

    Public Overrides ReadOnly Property FindContent As String
        Get
            Dim s = Me.Section
            ' With no embedded section, search text falls back to the feature's own content;
            ' otherwise searches match the created section.
            If s Is Nothing Then Return MyBase.FindContent
            Return s.FindContent
        End Get
    End Property

    Public ReadOnly Property SectionType As System.Type
        Get
            ' Builds a namespace-qualified name, so "TabSection" becomes the ProfileSection
            ' namespace plus ".TabSection"; Type.GetType returns Nothing when no such type is
            ' found.
            Return System.Type.GetType($"{GetType(ProfileSection).Namespace}.{SectionTypeName}")
        End Get
    End Property

    <ProfileSectionPropertyAttribute>
    Public Property SectionTypeName As String
        Get
            Return [Property]("SectionTypeName").Value
        End Get
        Set(value As String)
            [Property]("SectionTypeName").Value = value
        End Set
    End Property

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
    ''' TargetRef and ParentRef both read and write the raw string of the same "Target" property
    ''' that Target exposes as a typed section.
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

    <ProfileSectionPropertyAttribute>
    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property Index As Integer
        Get
            Dim typedProp = TypedProperty(Of Integer)("Index")
            ' An empty stored value yields -1 rather than the typed default of 0, so an unset
            ' index is distinguishable from position zero.
            If String.IsNullOrEmpty(typedProp.Value) Then Return -1
            Return typedProp.TypedValue
        End Get
        Set(value As Integer)
            TypedProperty(Of Integer)("Index").TypedValue = value
        End Set
    End Property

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

    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        ' A type counts as user-defined if it derives from UserDefinedProfileSection, or if the
        ' first ParentSectionType attribute on it names a type that does, checked recursively up
        ' that chain; a type with neither returns False.
        Dim isUserDefinedSectionType As Func(Of System.Type, Boolean) = Function(candidateType As System.Type)
                                                                            If GetType(UserDefinedProfileSection).IsAssignableFrom(candidateType) Then Return True
                                                                            Dim attributes = candidateType.GetCustomAttributes(GetType(ParentSectionTypeAttribute), True)
                                                                            If attributes.Count = 0 Then Return False
                                                                            Dim parentSectionType = CType(attributes.First, ParentSectionTypeAttribute).ParentSectionType
                                                                            Return isUserDefinedSectionType(parentSectionType)
                                                                        End Function

        If prop.PropertyInfo.Name = "Target" Then
            Dim targets As New List(Of ProfileSection)
            ' Resolves the type from the assembly that defines ProfileSection; an unknown name
            ' gives Nothing and so an empty target list.
            Dim t = GetType(ProfileSection).Assembly.GetType($"{GetType(ProfileSection).Namespace}.{SectionTypeName}")
            If t IsNot Nothing AndAlso (GetType(ClassificationSectionBase).IsAssignableFrom(t) Or isUserDefinedSectionType(t)) Then

                ' Every section under Root that matches any declared parent type is a candidate;
                ' overlapping attributes can collect the same section twice, which Distinct then
                ' removes.
                For Each attr As ParentSectionTypeAttribute In t.GetCustomAttributes(GetType(ParentSectionTypeAttribute), True)
                    targets.AddRange(Root.FindChildren(attr.ParentSectionType))
                Next
            End If

            Return targets.Distinct
        End If

        Return MyBase.GetPotentialValuesFor(prop)
    End Function

    Public Overrides Function GetPotentialParents() As IEnumerable(Of ProfileSection)
        ' Depth-first walk that adds the starting section and every descendant assignable to the
        ' given type, so subclasses of the requested type are included too.
        Dim addDescendants As Action(Of ProfileSection, System.Type, List(Of ProfileSection)) = Sub(s, t, list)
                                                                                                    If t.IsAssignableFrom(s.GetType) Then
                                                                                                        list.Add(s)
                                                                                                    End If
                                                                                                    For Each c In s.Children
                                                                                                        addDescendants(c, t, list)
                                                                                                    Next
                                                                                                End Sub

        ' Maps the created section's type name to the sections that may hold it, using fixed
        ' containers for top-level kinds and matching descendants for nested kinds; for example,
        ' "TabSection" yields every TabsSection under RootSection.Modes.
        Select Case SectionTypeName
            Case "CommandSection"
                Dim modes As New List(Of ProfileSection)
                addDescendants(RootSection.Modes, GetType(VariableInputSection), modes)
                Return modes
            Case "UserDefinedModeSection", "PropertiesModeSection"
                Return {RootSection.Modes}
            Case "UserInterfaceSection"
                Dim modes As New List(Of ProfileSection)
                addDescendants(RootSection.Modes, GetType(UserInterfacesSection), modes)
                Return modes
            Case "TabsSection"
                Dim modes As New List(Of ProfileSection)
                addDescendants(RootSection.Modes, GetType(UserInterfaceSection), modes)
                Return modes
            Case "TabSection"
                Dim modes As New List(Of ProfileSection)
                addDescendants(RootSection.Modes, GetType(TabsSection), modes)
                Return modes
            Case "GroupBoxSection"
                Dim modes As New List(Of ProfileSection)
                addDescendants(RootSection.Modes, GetType(UserInterfaceSection), modes)
                ' Group boxes may sit directly in a user interface or inside a tab, so both kinds
                ' are gathered into one list.
                addDescendants(RootSection.Modes, GetType(TabSection), modes)
                Return modes
            Case "VariableInputSection"
                Dim modes As New List(Of ProfileSection)
                addDescendants(RootSection.Modes, GetType(GroupBoxSection), modes)
                Return modes
            Case "ItemTableSection"
                Dim modes As New List(Of ProfileSection)
                addDescendants(RootSection.Modes, GetType(TableViewsSection), modes)
                Return modes
            Case "ClassificationSection"
                Dim modes As New List(Of ProfileSection)
                addDescendants(RootSection.Modes, GetType(ClassificationSectionBase), modes)
                Return modes

            Case "UserVariableGroupSection"
                Return {RootSection.Variables}
            Case "VariableSection"
                ' A variable may go into any direct child of the Variables container.
                Return RootSection.Variables.Children

            Case "RegularListSection"
                Return {RootSection.Lists.RegularLists}
            Case "DataFolderSection"
                Return {RootSection.Lists.FileLists}
            Case "TextFileSection", "XmlFileSection"
                Dim folders As New List(Of ProfileSection)
                addDescendants(RootSection.Lists, GetType(DataFolderSection), folders)
                Return folders
            Case "DatabaseConnectionSection"
                Return {RootSection.Lists.DatabaseLists}
            Case "QueryListSection"
                Dim connections As New List(Of ProfileSection)
                addDescendants(RootSection.Lists, GetType(DatabaseConnectionSection), connections)
                Return connections
            Case "MaterialListSection"
                Return {RootSection.Lists.MaterialLists}
            Case "HttpConnectionSection"
                Return {RootSection.Lists.HttpLists}
            Case "JsonHttpListSection"
                Dim connections As New List(Of ProfileSection)
                addDescendants(RootSection.Lists, GetType(HttpConnectionSection), connections)
                Return connections

            Case "XmlNumberGeneratorSection"
                Return {RootSection.NumberGenerators}

            Case "FileNameDefinitionSection"
                Return {RootSection.FileNames}
            Case "DirectoryNameDefinitionSection"
                Return {RootSection.DirectoryNames}

            Case "EpdmVaultSection"
                Return {RootSection.Connections}
            Case "EpdmCommandDefinition"
                Dim connections As New List(Of ProfileSection)
                addDescendants(RootSection.Connections, GetType(EpdmCommandsSection), connections)
                Return connections
            Case "EpdmHookSection"
                Dim connections As New List(Of ProfileSection)
                addDescendants(RootSection.Connections, GetType(EpdmHooksSection), connections)
                Return connections
            Case "EpdmTaskSection"
                Dim connections As New List(Of ProfileSection)
                addDescendants(RootSection.Connections, GetType(EpdmTasksSection), connections)
                Return connections
            Case "EpdmCardButtonSection"
                Dim connections As New List(Of ProfileSection)
                addDescendants(RootSection.Connections, GetType(EpdmCardButtonsSection), connections)
                Return connections
            Case "ActivitySection"
                Dim connections As New List(Of ProfileSection)
                ' Activity types are searched across the whole root, not within one container.
                addDescendants(RootSection, GetType(ActivityTypeSection), connections)
                ' Iterates over a copy so that removals leave the loop intact. When the embedded
                ' section is an ActivitySection, only types whose ActivityType equals its Type are
                ' kept; otherwise all are kept.
                For Each t As ActivityTypeSection In connections.ToArray
                    Dim a = TryCast(Section, ActivitySection)
                    If a IsNot Nothing Then
                        If Not t.ActivityType.Equals(a.Type) Then
                            connections.Remove(t)
                        End If
                    End If
                Next
                Return connections
            Case Else
                Return New ProfileSection() {}
        End Select
    End Function

    Protected Overrides Function CreateElement() As XElement
        Return <cw:CreateSectionFeature Id=<%= Guid.NewGuid.ToString %>/>
    End Function

    Friend Overrides Function GetElementToSerialize() As XElement
        ' The embedded section's serialized form is appended to the base manifest, so the created
        ' section travels with the feature.
        Dim manifest = MyBase.GetElementToSerialize
        Dim section = Me.Section
        If section IsNot Nothing Then manifest.Add(section.GetElementToSerialize)
        Return manifest
    End Function

    Dim _section As XmlElementSectionBase
    ''' <summary>
    ''' The getter parses the first child of Element on first use, with SectionTypeName choosing the
    ''' class, and returns Nothing when there is no child.
    ''' </summary>
    Public Property Section As XmlElementSectionBase
        Get
            If _section Is Nothing Then
                Dim se = Element.Elements.FirstOrDefault
                If se Is Nothing Then Return Nothing
                _section = ProfileSection.Parse(SectionTypeName, se, Me)
            End If
            Return _section
        End Get
        Set(value As XmlElementSectionBase)
            _section = value
            ' Copies the children to an array before removing them so that removal leaves the
            ' enumeration intact; clearing every child keeps at most one embedded section in
            ' Element.
            Dim se = Element.Elements.ToArray
            For Each x In se
                x.Remove()
            Next

            If value IsNot Nothing Then
                ' Stores the short class name, so a TabSection instance writes "TabSection";
                ' assigning Nothing clears the children but leaves the attribute as it was.
                Element.@SectionTypeName = value.GetType.Name
                Element.Add(value.Element)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Walks up through FeatureSection parents until it reaches an ExternalFeatureSection, then
    ''' replaces e's Id with the id that section maps it to. The walk ends without a change once a
    ''' parent is not a FeatureSection.
    ''' </summary>
    Friend Sub GenerateNewId(e As XElement)
        Dim parent As FeatureSection = Me
        While parent IsNot Nothing
            If TypeOf (parent) Is ExternalFeatureSection Then Exit While
            parent = TryCast(parent.Parent, FeatureSection)
        End While
        If parent IsNot Nothing Then
            e.@Id = CType(parent, ExternalFeatureSection).GetReplacedId(e.@Id)
        End If
    End Sub

    Protected Overrides Sub ParseLegacyData()
        MyBase.ParseLegacyData()

        ' A legacy Target reference that contains "@" is only written to trace output; nothing is
        ' changed.
        Dim p = ParentRef
        If String.IsNullOrEmpty(p) Then Return
        If Not p.Contains("@") Then Return
        Trace.WriteLine(p)
    End Sub

    Public Overrides Function GetReferences() As List(Of ProfileSectionReference)
        Dim refs = MyBase.GetReferences()
        ' A suppressed feature reports only the base references and leaves out those of the
        ' embedded section.
        If IsEffectivelySuppressed Then Return refs
        Dim section = Me.Section
        If section Is Nothing Then Return refs
        refs.AddRange(section.GetReferences)
        Return refs
    End Function

    Public Overrides Function ToString() As String
        ' Reads the field instead of Section, so displaying the feature never triggers parsing;
        ' features with no parsed section fall back to the base text.
        If _section Is Nothing Then Return MyBase.ToString
        Return $"Create {_section}"
    End Function

    Public Overrides Function Clone() As ProfileSection
        ' Returns the base clone as this class; the cast requires the base to produce a
        ' CreateSectionFeatureSection instance.
        Return CType(MyBase.Clone(), CreateSectionFeatureSection)
    End Function

End Class

End Namespace
