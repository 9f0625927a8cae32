' Exposes a profile feature that wraps a single nested section, kept as the only child element of
' this feature's XML element; its concrete class is named by the SectionTypeName attribute. The
' nested section is parsed lazily and cached. Replacing it rewrites the child element and
' attribute together, so the XML and the cached object stay in step. Serialization, reference
' collection, search text and the display string all defer to the nested section when one exists.
' For editing, the class offers candidate Target values and candidate parents, chosen from
' SectionTypeName by walking the root's section tree.
Imports System.ComponentModel
Imports System.Reflection
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

<CanBeCreatedByUser(False)>
Partial Public Class CreateSectionFeatureSection
    Inherits FeatureSection

    Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Reads the type name from the incoming element before reusing the variable. It then parses
    ''' the first child of this feature's own element, if there is one, and caches the result. With
    ''' no child element, the field stays Nothing and the Section getter retries later.
    ''' </summary>
    Sub New(e As XElement)
        MyBase.New(e)
        Dim st = e.@SectionTypeName
        e = Element.Elements.FirstOrDefault()
        If e IsNot Nothing Then
            _section = ProfileSection.Parse(st, e, Me)
        End If
    End Sub

    Sub New()
    End Sub

    Public Overrides ReadOnly Property FindContent As String
        Get
            ' Falls back to the base text when there is no nested section, so a feature without
            ' content remains searchable.
            Dim s = Section
            If s Is Nothing Then Return MyBase.FindContent
            Return s.FindContent
        End Get
    End Property

    Public ReadOnly Property SectionType As Type
        Get
            ' Qualifies the stored short name with ProfileSection's namespace. Returns Nothing
            ' when no type of that name is found.
            Dim name = $"{GetType(ProfileSection).Namespace}.{SectionTypeName}"
            Return Type.GetType(name)
        End Get
    End Property

    <ProfileSectionProperty()>
    Public Property SectionTypeName As String
        Get
            Return [Property]("SectionTypeName").Value
        End Get
        Set(value As String)
            [Property]("SectionTypeName").Value = value
        End Set
    End Property

    <Category("Behavior")>
    <IsParentSectionReference("Parent")>
    Public Property Target As ProfileSection
        Get
            Return TypedProperty(Of ProfileSection)("Target").TypedValue
        End Get
        Set(value As ProfileSection)
            TypedProperty(Of ProfileSection)("Target").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the same "Target" property as Target, but as its raw stored string rather
    ''' than a resolved section.
    ''' </summary>
    Public Property ParentRef As String
        Get
            Return [Property]("Target").Value
        End Get
        Set(value As String)
            [Property]("Target").Value = value
        End Set
    End Property

    <ProfileSectionProperty()>
    <Category("Behavior")>
    <IsEditableProperty>
    Public Property Index As Integer
        Get
            Dim p = TypedProperty(Of Integer)("Index")
            ' An unset or empty stored value reads as -1 instead of the typed default of 0.
            If String.IsNullOrEmpty(p.Value) Then Return -1
            Return p.TypedValue
        End Get
        Set(value As Integer)
            TypedProperty(Of Integer)("Index").TypedValue = value
        End Set
    End Property

    <Category("Behavior")>
    <IsEditableProperty>
    Public Property HideCreatedSection As Boolean
        Get
            Return TypedProperty(Of Boolean)("HideCreatedSection").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("HideCreatedSection").TypedValue = value
        End Set
    End Property


    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        ' Returns True when the type, or the type reached by following ParentSectionType
        ' attributes upward, derives from UserDefinedProfileSection. Only the first such attribute
        ' on each type is followed. Example: type A declares parent B, and B derives from
        ' UserDefinedProfileSection, so the result is True. A type with neither gives False.
        Dim _canHavePropertiesSection As Func(Of Type, Boolean) =
            Function(sectionType As Type)
                If GetType(UserDefinedProfileSection).IsAssignableFrom(sectionType) Then
                    Return True
                Else
                    Dim atts = sectionType.GetCustomAttributes(GetType(ParentSectionTypeAttribute), True)
                    If atts.Count = 0 Then
                        Return False
                    Else
                        Dim parentSectionType = CType(atts.First, ParentSectionTypeAttribute).ParentSectionType
                        Return _canHavePropertiesSection(parentSectionType)
                    End If
                End If
            End Function

        Select Case prop.PropertyInfo.Name
            Case NameOf(Target)
                Dim list = New List(Of ProfileSection)
                ' Looks up the type only in ProfileSection's own assembly. An unknown name yields
                ' Nothing and an empty list.
                Dim t = GetType(ProfileSection).Assembly.GetType($"{GetType(ProfileSection).Namespace}.{SectionTypeName}")
                If t IsNot Nothing AndAlso (GetType(ClassificationSectionBase).IsAssignableFrom(t) Or
                                            _canHavePropertiesSection(t)) Then
                    ' A type may declare several parent types. Every root-level section of each
                    ' declared type becomes a Target candidate.
                    For Each att As ParentSectionTypeAttribute In t.GetCustomAttributes(GetType(ParentSectionTypeAttribute), True)

                        list.AddRange(Root.FindChildren(att.ParentSectionType))
                    Next
                End If

                Return list
            Case Else
                Return MyBase.GetPotentialValuesFor(prop)
        End Select
    End Function

    Public Overrides Function GetPotentialParents() As IEnumerable(Of ProfileSection)
        ' Walks depth-first in pre-order, starting node included. It appends each section whose
        ' runtime type is assignable to t, so subclasses of t also match.
        Dim AddDescendants As Action(Of ProfileSection, Type, List(Of ProfileSection)) =
                             Sub(s As ProfileSection, t As Type, list As List(Of ProfileSection))
                                 If t.IsAssignableFrom(s.GetType) Then
                                     list.Add(s)
                                 End If
                                 For Each child In s.Children
                                     AddDescendants(child, t, list)
                                 Next
                             End Sub
        ' Picks the allowed parent sections for the section this feature would create. A fixed
        ' container is returned directly, while other cases collect every matching descendant
        ' under a subtree.
        Select Case SectionTypeName
            Case NameOf(CommandSection)
                Dim l = New List(Of ProfileSection)
                AddDescendants(Me.RootSection.Modes, GetType(VariableInputSection), l)
                Return l
            ' Modes are placed directly under the Modes container, so that container is the only
            ' candidate.
            Case NameOf(UserDefinedModeSection), NameOf(PropertiesModeSection)
                Return {Me.RootSection.Modes}
            Case NameOf(UserInterfaceSection)
                Dim l = New List(Of ProfileSection)
                AddDescendants(Me.RootSection.Modes,
                               GetType(UserInterfacesSection), l)
                Return l
            Case NameOf(TabsSection)
                Dim l = New List(Of ProfileSection)
                AddDescendants(Me.RootSection.Modes,
                               GetType(UserInterfaceSection), l)
                Return l
            Case NameOf(TabSection)
                Dim l = New List(Of ProfileSection)
                AddDescendants(Me.RootSection.Modes,
                               GetType(TabsSection), l)
                Return l
            ' Group boxes may sit under a user interface or under a tab. The list holds all user
            ' interface matches first, then all tab matches.
            Case NameOf(GroupBoxSection)
                Dim l = New List(Of ProfileSection)
                AddDescendants(Me.RootSection.Modes,
                               GetType(UserInterfaceSection), l)
                AddDescendants(Me.RootSection.Modes,
                                GetType(TabSection), l)
                Return l
            Case NameOf(VariableInputSection)
                Dim l = New List(Of ProfileSection)
                AddDescendants(Me.RootSection.Modes,
                                GetType(GroupBoxSection), l)
                Return l
            Case NameOf(ItemTableSection)
                Dim l = New List(Of ProfileSection)
                AddDescendants(Me.RootSection.Modes,
                               GetType(TableViewsSection), l)
                Return l
            Case NameOf(ClassificationSection)
                Dim l = New List(Of ProfileSection)
                AddDescendants(Me.RootSection.Modes,
                               GetType(ClassificationSectionBase), l)
                Return l
            Case NameOf(UserVariableGroupSection)
                Return {Me.RootSection.Variables}
            Case NameOf(VariableSection)
                ' A variable's parent must be one of the existing children of the Variables
                ' container.
                Return Me.RootSection.Variables.Children
            Case NameOf(RegularListSection)
                Return {Me.RootSection.Lists.RegularLists}
            Case NameOf(DataFolderSection)
                Return {Me.RootSection.Lists.FileLists}
            Case NameOf(TextFileSection), NameOf(XmlFileSection)
                Dim l = New List(Of ProfileSection)
                AddDescendants(Me.RootSection.Lists,
                               GetType(DataFolderSection), l)
                Return l
            Case NameOf(DatabaseConnectionSection)
                Return {Me.RootSection.Lists.DatabaseLists}
            Case NameOf(QueryListSection)
                Dim l = New List(Of ProfileSection)
                AddDescendants(Me.RootSection.Lists,
                               GetType(DatabaseConnectionSection), l)
                Return l
            Case NameOf(MaterialListSection)
                Return {Me.RootSection.Lists.MaterialLists}
            Case NameOf(HttpConnectionSection)
                Return {Me.RootSection.Lists.HttpLists}
            Case NameOf(JsonHttpListSection)
                Dim l = New List(Of ProfileSection)
                AddDescendants(Me.RootSection.Lists,
                                GetType(HttpConnectionSection), l)
                Return l
            Case NameOf(XmlNumberGeneratorSection)
                Return {Me.RootSection.NumberGenerators}
            Case NameOf(FileNameDefinitionSection)
                Return {Me.RootSection.FileNames}
            Case NameOf(DirectoryNameDefinitionSection)
                Return {Me.RootSection.DirectoryNames}
            Case NameOf(EpdmVaultSection)
                Return {Me.RootSection.Connections}
            ' Matched against this literal string, so SectionTypeName must be stored exactly as
            ' written here.
            Case "EpdmCommandDefinition"
                Dim l = New List(Of ProfileSection)
                AddDescendants(Me.RootSection.Connections, GetType(EpdmCommandsSection), l)
                Return l
            Case NameOf(EpdmHookSection)
                Dim l = New List(Of ProfileSection)
                AddDescendants(Me.RootSection.Connections, GetType(EpdmHooksSection), l)
                Return l
            Case NameOf(EpdmTaskSection)
                Dim l = New List(Of ProfileSection)
                AddDescendants(Me.RootSection.Connections, GetType(EpdmTasksSection), l)
                Return l
            Case NameOf(EpdmCardButtonSection)
                Dim l = New List(Of ProfileSection)
                AddDescendants(Me.RootSection.Connections, GetType(EpdmCardButtonsSection), l)
                Return l

            Case NameOf(ActivitySection)
                Dim l = New List(Of ProfileSection)
                ' This case searches the whole root rather than only Modes.
                AddDescendants(Me.RootSection, GetType(ActivityTypeSection), l)
                ' Enumerates a copy, because removing from the list while enumerating it directly
                ' would throw.
                For Each t In l.ToArray
                    Dim ats = CType(t, ActivityTypeSection)
                    ' Filtering applies only when the nested section is an ActivitySection.
                    ' Otherwise every activity type found is returned.
                    Dim s = TryCast(Section, ActivitySection)
                    If s IsNot Nothing AndAlso
                        Not ats.ActivityType.Equals(s.Type) Then  ' Remove activitytypes not currently active
                        l.Remove(ats)
                    End If
                Next
                Return l


            ' Any type name without a case gets no candidate parents.
            Case Else
                Return {}
        End Select

    End Function

    Protected Overrides Function CreateElement() As XElement
        ' Each new element gets a fresh GUID as its Id.
        Return <cw:CreateSectionFeature Id=<%= Guid.NewGuid.ToString %>/>
    End Function

    Friend Overrides Function GetElementToSerialize() As XElement
        Dim e = MyBase.GetElementToSerialize()

        Dim s = Section()
        If s IsNot Nothing Then
            ' Appends the nested section's own serialized form to the element produced by the
            ' base.
            e.Add(s.GetElementToSerialize)
        End If

        Return e
    End Function

    Public Property Section As XmlElementSectionBase
        Get
            ' Parsing happens on first access and is cached. While no child element exists, each
            ' access tries again.
            If _section Is Nothing Then
                Dim e = Element.Elements.FirstOrDefault
                If e Is Nothing Then
                    _section = Nothing
                Else
                    _section = ProfileSection.Parse(SectionTypeName, e, Me)
                End If
            End If
            Return _section
        End Get
        Set(value As XmlElementSectionBase)
            _section = value
            ' Clears every existing child element, so the feature holds at most one nested
            ' section.
            For Each e In Element.Elements.ToArray
                e.Remove()
            Next
            ' Setting Nothing clears the children but leaves the SectionTypeName attribute as it
            ' was.
            If value IsNot Nothing Then
                Element.@SectionTypeName = value.GetType.Name
                Element.Add(value.Element)
            End If
        End Set
    End Property

    Friend Sub GenerateNewId(e As XElement)
        ' Starts with this feature and climbs through FeatureSection parents to the nearest
        ' ExternalFeatureSection. The climb stops when a parent is not a FeatureSection. Without
        ' such an ancestor, the Id is left unchanged.
        Dim p As FeatureSection = Me
        While p IsNot Nothing AndAlso Not TypeOf p Is ExternalFeatureSection
            p = TryCast(p.Parent, FeatureSection)
        End While
        If p IsNot Nothing Then
            e.@Id = CType(p, ExternalFeatureSection).GetReplacedId(e.@Id)
        End If
    End Sub

    Public Overrides Function GetReferences() As List(Of ProfileSectionReference)
        Dim l = MyBase.GetReferences()
        ' A suppressed feature contributes only its base references, never those of the nested
        ' section.
        If Not IsEffectivelySuppressed Then
            Dim s = Section
            If Not s Is Nothing Then
                l.AddRange(s.GetReferences())
            End If
        End If
        Return l
    End Function

    Public Overrides Function ToString() As String
        ' Reads the field rather than the Section property, so no parse is triggered. Until the
        ' section has been loaded, the base text is shown.
        If _section Is Nothing Then
            Return (MyBase.ToString())
        End If
        Return $"Create {_section}"
    End Function

    Public Overrides Function Clone() As ProfileSection
        ' The cast requires the base clone to produce a CreateSectionFeatureSection. Nothing
        ' beyond the base clone is copied here.
        Dim b = CType(MyBase.Clone, CreateSectionFeatureSection)
        Return b
    End Function
End Class

End Namespace
