' Models the feature part of a profile tree, where each section is backed by an XElement and its
' property accessors read and write values through the base Property and TypedProperty helpers.
' FeaturesSection is the built-in top-level node. It builds its children from the profile's
' Features element, choosing a section class by each child element's local name.
' UserDefinedFeatureSection does the same for its own nested elements and can save itself as a
' standalone XML document. CreateSectionFeatureSection holds one child element, parsed into a
' section of the type named by its SectionTypeName attribute, and offers candidate parents and
' targets by searching the root section. Every CreateElement override builds a fresh element in
' the same profile namespace and declares the cw prefix for it.
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Feature that can contain other features and settings, is shown by its Name, and can write
    ''' itself to its own feature file.
    ''' </summary>
    Public Class UserDefinedFeatureSection
        Inherits FeatureSection

#Region "Constructors"

        ''' <summary>
        ''' Builds the section from a serialized form under the given parent; the base constructor
        ''' does all the work.
        ''' </summary>
        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' Wraps an existing element, as CreateChildren does for each nested element it recognises.
        ''' </summary>
        Public Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' Parameterless constructor; any element is presumably supplied later through the base
        ''' CreateElement path.
        ''' </summary>
        Public Sub New()
        End Sub
#End Region

        ''' <summary>
        ''' The editor shows the user-entered Name, so an unnamed feature displays as empty.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return Me.Name
            End Get
        End Property

        <IsEditableProperty()>
        Public Property Name() As String
            Get
                Return MyBase.Property("Name").Value
            End Get
            Set(ByVal value As String)
                MyBase.Property("Name").Value = value
            End Set
        End Property

        <IsEditableProperty()>
        Public Property Description() As String
            Get
                Return MyBase.Property("Description").Value
            End Get
            Set(ByVal value As String)
                MyBase.Property("Description").Value = value
            End Set
        End Property

        ''' <summary>
        ''' Flag stored as a typed Boolean property in the element; this class only reads and writes
        ''' it and does not act on it.
        ''' </summary>
        <IsEditableProperty(), PropertyCategory("Behavior")>
        Public Property ExportOnSaveAs As Boolean
            Get
                Return MyBase.TypedProperty(Of Boolean)("ExportOnSaveAs").TypedValue
            End Get
            Set(value As Boolean)
                MyBase.TypedProperty(Of Boolean)("ExportOnSaveAs").TypedValue = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("Behavior")>
        Public Property HideSubFeatures As Boolean
            Get
                Return MyBase.TypedProperty(Of Boolean)("HideSubFeatures").TypedValue
            End Get
            Set(value As Boolean)
                MyBase.TypedProperty(Of Boolean)("HideSubFeatures").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Target file of the feature; the attribute supplies the file dialog filter, and Export
        ''' reads this value to build the output path.
        ''' </summary>
        <IsFileInfoProperty("ObveVik Feature Files (*.cwfx)|*.cwfx"), PropertyCategory("Behavior")>
        Public Property [FileName] As System.IO.FileInfo
            Get
                Return MyBase.TypedProperty(Of System.IO.FileInfo)("FileName").TypedValue
            End Get
            Set(value As System.IO.FileInfo)
                MyBase.TypedProperty(Of System.IO.FileInfo)("FileName").TypedValue = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return "User defined feature " + Me.DisplayName
        End Function

        ''' <summary>
        ''' Wraps the serialized element as the root of a new document, so ExportAs saves exactly
        ''' what GetElementToSerialize produces for this section and its contents.
        ''' </summary>
        Public Function ToXDocument() As XDocument
            Dim doc = New XDocument()
            doc.Add(Me.GetElementToSerialize())
            Return doc
        End Function

        ''' <summary>
        ''' Each call creates a new element with a freshly generated Id GUID, so two elements
        ''' created this way never share an Id; the xmlns:cw attribute makes the namespace serialize
        ''' with the cw prefix.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Dim [namespace] As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
            Dim NamespaceAttName As XName = XNamespace.Xmlns + "cw"
            Dim element = New XElement([namespace] + "Feature")
            element.Add(New XAttribute("Id", Guid.NewGuid().ToString()))
            element.Add(New XAttribute(NamespaceAttName, [namespace]))
            Return element
        End Function

        ''' <summary>
        ''' Recreates the child sections from the element's direct children, picking each class by
        ''' local name; elements with any other name are skipped without error. The base
        ''' CreateChildren runs after the recognised children have been added.
        ''' </summary>
        Public Overloads Overrides Sub CreateChildren()
            For Each childElement In Me.Element.Elements()
                Select Case childElement.Name.LocalName
                    Case "Feature"
                        AddChild(New UserDefinedFeatureSection(childElement), Nothing)
                    Case "CreateSectionFeature"
                        AddChild(New CreateSectionFeatureSection(childElement), Nothing)
                    Case "FileBasedFeature"
                        AddChild(New FileBasedFeatureSection(childElement), Nothing)
                    Case "BuiltinFeature"
                        AddChild(New BuiltinFeatureSection(childElement), Nothing)
                    Case "ActivityArgument"
                        AddChild(New ActivityArgumentSection(childElement), Nothing)
                    Case "FeatureSetting"
                        AddChild(New FeatureSettingSection(childElement), Nothing)
                End Select
            Next
            MyBase.CreateChildren()
        End Sub

        ''' <summary>
        ''' Saves the feature document to fileName. An empty name throws. A relative name is joined
        ''' to the profile's DirectoryName, which must be set or an InvalidOperationException is
        ''' thrown.
        ''' </summary>
        Public Sub ExportAs(ByVal fileName As String)
            If String.IsNullOrEmpty(fileName) Then
                Throw New InvalidOperationException("Unable to export feature with empty filename.")
            End If
            If Not System.IO.Path.IsPathRooted(fileName) Then
                If String.IsNullOrEmpty(Me.RootSection.Profile.DirectoryName) Then
                    Throw New InvalidOperationException("")
                End If
                ' Plain string concatenation, so any separator has to come from DirectoryName or
                ' fileName itself.
                fileName = Me.RootSection.Profile.DirectoryName + fileName
            End If
            ' Creates the target directory, including missing parents, before saving, because
            ' XDocument.Save does not create folders.
            Dim di = New IO.DirectoryInfo(IO.Path.GetDirectoryName(fileName))
            If Not di.Exists Then
                di.Create()
            End If
            Me.ToXDocument.Save(fileName)
        End Sub

        ''' <summary>
        ''' Builds the export path from FileName and passes it to ExportAs; with no FileName set,
        ''' nothing is written.
        ''' </summary>
        Public Sub Export()
            If Me.FileName Is Nothing Then
                Exit Sub
            End If
            Dim value = Me.FileName.FullName
            ' An empty full name falls back to the feature's Name as the file name.
            If String.IsNullOrEmpty(value) Then
                value = Me.Name
            End If
            ' Appends the feature file extension only when the path has none, so "Gears" becomes
            ' "Gears.cwfx" but "Gears.xml" stays as it is.
            If String.IsNullOrEmpty(System.IO.Path.GetExtension(value)) Then
                value = value + ".cwfx"
            End If
            ' For a relative path, walks up the chain of UserDefinedFeatureSection ancestors and
            ' prefixes each one's Name as a folder. Example: "c.cwfx" under parent "B" under
            ' parent "A" becomes "B\c.cwfx" and then "A\B\c.cwfx". The walk stops at the first
            ' ancestor that is not a user-defined feature.
            If Not System.IO.Path.IsPathRooted(value) Then
                Dim current = Me
                Do
                    current = TryCast(current.Parent, UserDefinedFeatureSection)
                    If Not current Is Nothing Then
                        value = current.Name + System.IO.Path.DirectorySeparatorChar + value
                    End If
                Loop While Not current Is Nothing
            End If
            Me.ExportAs(value)
        End Sub
    End Class

    ''' <summary>
    ''' Feature that adds one profile section of a chosen type under a chosen parent. The section is
    ''' stored as the single child element of this feature's element.
    ''' </summary>
    <CanBeCreatedByUser(False)>
    Public Class CreateSectionFeatureSection
        Inherits FeatureSection

#Region "Constructors"

        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' Reads the SectionTypeName attribute from the incoming element, then parses its first
        ''' child element into the held section, with this feature as the parse context. With no
        ''' child element, the section stays empty until the Section getter tries again.
        ''' </summary>
        Public Sub New(ByVal e As XElement)
            MyBase.New(e)
            Dim sectionTypeName = e.@SectionTypeName
            e = Me.Element.Elements().FirstOrDefault
            If e IsNot Nothing Then
                _section = ProfileSection.Parse(sectionTypeName, e, Me)
            End If
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Search text comes from the created section when there is one, otherwise from the base
        ''' feature.
        ''' </summary>
        Public Overrides ReadOnly Property FindContent As String
            Get
                If Me.Section Is Nothing Then
                    Return MyBase.FindContent
                Else
                    Return Me.Section.FindContent
                End If
            End Get
        End Property

        ''' <summary>
        ''' Resolves SectionTypeName as a type in ProfileSection's namespace. Type.GetType with a
        ''' name that is not assembly-qualified searches only the calling assembly and the core
        ''' library, and returns Nothing if the type is not found.
        ''' </summary>
        Public ReadOnly Property SectionType As Type
            Get
                Dim typeName AS String = String.Format("{0}.{1}", GetType(ProfileSection).Namespace, Me.SectionTypeName)
                Dim foundType = Type.GetType(typeName)
                Return foundType
            End Get
        End Property

        <ProfileSectionPropertyAttribute>
        Public Property [SectionTypeName]() As String
            Get
                Return Me.Property("SectionTypeName").Value
            End Get
            Set(ByVal value As String)
                Me.Property("SectionTypeName").Value = value
            End Set
        End Property

        <IsParentSectionReference("Parent"), PropertyCategory("Behavior")>
        Public Property [Target]() As ProfileSection
            Get
                Return Me.TypedProperty(Of ProfileSection)("Target").TypedValue
            End Get
            Set(ByVal value As ProfileSection)
                Me.TypedProperty(Of ProfileSection)("Target").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' TargetRef and ParentRef both read and write the same raw "Target" property string that
        ''' the typed Target property resolves to a section.
        ''' </summary>
        Public Property [TargetRef]() As String
            Get
                Return Me.Property("Target").Value
            End Get
            Set(ByVal value As String)
                Me.Property("Target").Value = value
            End Set
        End Property

        Public Property ParentRef() As String
            Get
                Return Me.Property("Target").Value
            End Get
            Set(ByVal value As String)
                Me.Property("Target").Value = value
            End Set
        End Property


        ''' <summary>
        ''' Returns -1 when the stored raw value is empty, so an unset index is told apart from 0;
        ''' any other value goes through the typed conversion.
        ''' </summary>
        <ProfileSectionPropertyAttribute(), IsEditableProperty, PropertyCategory("Behavior")>
        Public Property Index() As Integer
            Get
                Dim typedProp = Me.TypedProperty(Of Integer)("Index")
                If String.IsNullOrEmpty(typedProp.Value) Then
                    Return -1
                End If
                Return typedProp.TypedValue
            End Get
            Set(ByVal value As Integer)
                Me.TypedProperty(Of Integer)("Index").TypedValue = value
            End Set
        End Property

        <IsEditableProperty, PropertyCategory("Behavior")>
        Public Property HideCreatedSection() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("HideCreatedSection").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("HideCreatedSection").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' For the Target property, lists the sections the created section could be placed under.
        ''' For any other property it defers to the base class.
        ''' </summary>
        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            ' Recursive test: a type counts as user-defined if it derives from
            ' UserDefinedProfileSection, or if the first ParentSectionTypeAttribute on it leads
            ' through the same test to such a type. A type with no such attribute ends the chain
            ' as False.
            Dim isUserDefinedSection As Func(Of Type, Boolean) = Function(sectionType As Type)
                                                                       If GetType(UserDefinedProfileSection).IsAssignableFrom(sectionType) Then
                                                                           Return True
                                                                       End If
                                                                       Dim attributes As Object() = sectionType.GetCustomAttributes(GetType(ParentSectionTypeAttribute), True)
                                                                       If attributes.Count = 0 Then
                                                                           Return False
                                                                       End If
                                                                       Dim parentSectionType As Type = DirectCast(attributes.First(), ParentSectionTypeAttribute).ParentSectionType
                                                                       Return isUserDefinedSection(parentSectionType)
                                                                   End Function
            If prop.PropertyInfo.Name = "Target" Then
                Dim list As New List(Of ProfileSection)()
                ' The type is looked up in ProfileSection's assembly, so an unknown
                ' SectionTypeName yields Nothing, the flag stays False and the result is empty.
                Dim type As Type = GetType(ProfileSection).Assembly.GetType(String.Format("{0}.{1}", GetType(ProfileSection).Namespace, Me.SectionTypeName))
                ' Only classification-based or user-defined section types get candidates.
                ' Non-short-circuit Or means the recursive test runs even when the first check is
                ' already True.
                Dim flag As Boolean = type IsNot Nothing AndAlso (GetType(ClassificationSectionBase).IsAssignableFrom(type) Or isUserDefinedSection(type))
                If flag Then
                    ' Collects every section in the tree whose type matches any declared parent
                    ' type. Distinct then removes sections found through more than one attribute.
                    For Each customAttribute As ParentSectionTypeAttribute In type.GetCustomAttributes(GetType(ParentSectionTypeAttribute), True)
                        list.AddRange(Root.FindChildren(customAttribute.ParentSectionType))
                    Next
                End If
                Return list.Distinct()
            End If
            Return MyBase.GetPotentialValuesFor(prop)
        End Function


#End Region

        ''' <summary>
        ''' Returns the sections that may become the parent of the created section, chosen by
        ''' SectionTypeName. Unlisted type names get an empty array.
        ''' </summary>
        Public Overrides Function GetPotentialParents() As IEnumerable(Of ProfileSection)

            ' Depth-first, pre-order walk: adds s and then every descendant whose runtime type is
            ' assignable to t, so the list is in tree order.
            Dim listChildrenOf As Action(Of ProfileSection, Type, List(Of ProfileSection)) = Sub(s As ProfileSection, t As Type, list As List(Of ProfileSection))
                                                                                                 If t.IsAssignableFrom(s.GetType) Then
                                                                                                     list.Add(s)
                                                                                                 End If
                                                                                                 For Each child In s.Children
                                                                                                     listChildrenOf(child, t, list)
                                                                                                 Next
                                                                                             End Sub
            Select Case Me.SectionTypeName
                Case "CommandSection"
                    Dim list = New List(Of ProfileSection)
                    listChildrenOf(Me.RootSection.Modes, GetType(VariableInputSection), list)
                    Return list
                ' These kinds attach directly to a fixed container section, so a one-element array
                ' is returned instead of searching the tree.
                Case "UserDefinedModeSection", "PropertiesModeSection"
                    Return {Me.RootSection.Modes}
                Case "UserInterfaceSection"
                    Dim list = New List(Of ProfileSection)
                    listChildrenOf(Me.RootSection.Modes, GetType(UserInterfacesSection), list)
                    Return list
                Case "TabsSection"
                    Dim list = New List(Of ProfileSection)
                    listChildrenOf(Me.RootSection.Modes, GetType(UserInterfaceSection), list)
                    Return list
                Case "TabSection"
                    Dim list = New List(Of ProfileSection)
                    listChildrenOf(Me.RootSection.Modes, GetType(TabsSection), list)
                    Return list
                ' Collects UserInterfaceSection matches first and TabSection matches second, so
                ' candidates keep that grouping rather than one merged tree order.
                Case "GroupBoxSection"
                    Dim list = New List(Of ProfileSection)
                    listChildrenOf(Me.RootSection.Modes, GetType(UserInterfaceSection), list)
                    listChildrenOf(Me.RootSection.Modes, GetType(TabSection), list)
                    Return list

                Case "VariableInputSection"
                    Dim list = New List(Of ProfileSection)
                    listChildrenOf(Me.RootSection.Modes, GetType(GroupBoxSection), list)
                    Return list
                Case "ItemTableSection"
                    Dim list = New List(Of ProfileSection)
                    listChildrenOf(Me.RootSection.Modes, GetType(TableViewsSection), list)
                    Return list
                Case "ClassificationSection"
                    Dim list = New List(Of ProfileSection)
                    listChildrenOf(Me.RootSection.Modes, GetType(ClassificationSectionBase), list)
                    Return list
                Case "UserVariableGroupSection"
                    Dim list = Me.RootSection.Variables
                    Return {list}
                ' Returns the existing children of the variables container as they stand, not a
                ' copied list.
                Case "VariableSection"
                    Dim list = Me.RootSection.Variables.Children
                    Return list
                Case "RegularListSection"
                    Dim list = Me.RootSection.Lists.RegularLists
                    Return {list}
                Case "DataFolderSection"
                    Dim list = Me.RootSection.Lists.FileLists
                    Return {list}
                Case "TextFileSection", "XmlFileSection"
                    Dim list = New List(Of ProfileSection)
                    listChildrenOf(Me.RootSection.Lists, GetType(DataFolderSection), list)
                    Return list
                Case "DatabaseConnectionSection"
                    Dim list = Me.RootSection.Lists.DatabaseLists
                    Return {list}
                Case "QueryListSection"
                    Dim list = New List(Of ProfileSection)
                    listChildrenOf(Me.RootSection.Lists, GetType(DatabaseConnectionSection), list)
                    Return list
                Case "MaterialListSection"
                    Dim list = Me.RootSection.Lists.MaterialLists
                    Return {list}
                Case "HttpConnectionSection"
                    Dim list = Me.RootSection.Lists.HttpLists
                    Return {list}
                Case "JsonHttpListSection"
                    Dim list = New List(Of ProfileSection)
                    listChildrenOf(Me.RootSection.Lists, GetType(HttpConnectionSection), list)
                    Return list

                Case "XmlNumberGeneratorSection"
                    Return {Me.RootSection.NumberGenerators}
                Case "FileNameDefinitionSection"
                    Return {Me.RootSection.FileNames}
                Case "DirectoryNameDefinitionSection"
                    Return {Me.RootSection.DirectoryNames}
                Case "EpdmVaultSection"
                    Return {Me.RootSection.Connections}
                Case "EpdmCommandDefinition"
                    Dim list = New List(Of ProfileSection)
                    listChildrenOf(Me.RootSection.Connections, GetType(EpdmCommandsSection), list)
                    Return list
                Case "EpdmHookSection"
                    Dim list = New List(Of ProfileSection)
                    listChildrenOf(Me.RootSection.Connections, GetType(EpdmHooksSection), list)
                    Return list
                Case "EpdmTaskSection"
                    Dim list = New List(Of ProfileSection)
                    listChildrenOf(Me.RootSection.Connections, GetType(EpdmTasksSection), list)
                    Return list
                Case "EpdmCardButtonSection"
                    Dim list = New List(Of ProfileSection)
                    listChildrenOf(Me.RootSection.Connections, GetType(EpdmCardButtonsSection), list)
                    Return list
                ' Searches the whole root, not only Modes, for activity type sections, then
                ' narrows the list when this feature already holds an activity.
                Case "ActivitySection"
                    Dim list As New List(Of ProfileSection)
                    listChildrenOf(Me.RootSection, GetType(ActivityTypeSection), list)
                    ' Iterates over a snapshot from ToArray because entries are removed from the
                    ' list inside the loop; enumerating the list directly would throw when it
                    ' changes.
                    For Each at As ActivityTypeSection In list.ToArray
                        If Me.Section IsNot Nothing Then
                            Dim a = TryCast(Me.Section, ActivitySection)
                            If a IsNot Nothing Then
                                ' Only allow the same type to be changed - This prevents recreating deleted activity references
                                If Not at.ActivityType.Equals(a.Type) Then
                                    list.Remove(at)
                                End If
                            End If
                        End If
                    Next
                    Return list
            End Select
            Return {}
        End Function


#Region "Properties"
        ''' <summary>
        ''' Same pattern as the other features: new Id GUID per call and the cw namespace
        ''' declaration, with CreateSectionFeature as the element name.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Dim [namespace] As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
            Dim NamespaceAttName As XName = XNamespace.Xmlns + "cw"
            Dim element = New XElement([namespace] + "CreateSectionFeature")
            element.Add(New XAttribute("Id", Guid.NewGuid().ToString()))
            element.Add(New XAttribute(NamespaceAttName, [namespace]))
            Return element
        End Function

        Friend Overrides Function GetElementToSerialize() As XElement
            Dim e = MyBase.GetElementToSerialize()
            Dim section = Me.Section
            ' The created section, when there is one, is appended to the serialized feature
            ' element.
            If section IsNot Nothing Then e.Add(section.GetElementToSerialize())
            Return e
        End Function

        ''' <summary>
        ''' Backing field for Section. It is also set by the XElement constructor, and ToString
        ''' reads it directly.
        ''' </summary>
        Private _section As XmlElementSectionBase
        Public Property [Section]() As XmlElementSectionBase
            Get
                ' Lazy parse: only when the field is empty is the first child element parsed. With
                ' no child it stays Nothing, and the next access tries again.
                If _section Is Nothing Then
                    Dim e = Me.Element.Elements().FirstOrDefault
                    If e Is Nothing Then
                        _section = Nothing
                    Else
                        _section = ProfileSection.Parse(Me.SectionTypeName, e, Me)
                    End If
                End If
                Return _section
            End Get
            Set(ByVal value As XmlElementSectionBase)
                ' Replaces the content: all current child elements are removed, and the new
                ' section's element and its type name are stored. ToArray is needed because
                ' removing elements while enumerating the live Elements sequence would break the
                ' enumeration.
                _section = value
                For Each childElement In Me.Element.Elements().ToArray
                    childElement.Remove()
                Next
                ' Setting Nothing clears the children but leaves the old SectionTypeName attribute
                ' in place.
                If value IsNot Nothing Then
                    ' Stores the runtime class name, which SectionType and the parse calls later
                    ' resolve within ProfileSection's namespace.
                    Me.Element.@SectionTypeName = value.GetType().Name
                    Me.Element.Add(value.Element)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Walks up through FeatureSection parents to the nearest ExternalFeatureSection and lets
        ''' it swap e's Id for its replacement Id. The walk also ends at the first parent that is
        ''' not a FeatureSection, and then e is left unchanged.
        ''' </summary>
        Friend Sub GenerateNewId(ByVal e As XElement)
            Dim parent As FeatureSection = Me
            Do While parent IsNot Nothing AndAlso Not TypeOf (parent) Is ExternalFeatureSection
                parent = TryCast(parent.Parent, FeatureSection)
            Loop
            If parent IsNot Nothing Then
                e.@Id = DirectCast(parent, ExternalFeatureSection).GetReplacedId(e.@Id)
            End If
        End Sub

        ''' <summary>
        ''' After the base legacy handling, writes any Target reference containing "@" to the trace
        ''' output; the value is only logged and not changed.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            MyBase.ParseLegacyData()
            Dim parentRefVal = ParentRef
            If Not String.IsNullOrEmpty(parentRefVal) AndAlso parentRefVal.Contains("@") Then
                Trace.WriteLine(parentRefVal)
            End If
        End Sub

        ''' <summary>
        ''' A suppressed feature contributes only its base references. Otherwise the created
        ''' section's references are appended, and reading Section here may trigger its lazy parse.
        ''' </summary>
        Public Overrides Function GetReferences() As List(Of ProfileSectionReference)
            Dim list = MyBase.GetReferences
            If Not Me.IsEffectivelySuppressed Then
                Dim section = Me.Section
                If section IsNot Nothing Then
                    list.AddRange(section.GetReferences)
                End If
            End If
            Return list
        End Function

        ''' <summary>
        ''' Reads the field rather than the Section property, so calling ToString never triggers a
        ''' parse; an unparsed feature shows the base text.
        ''' </summary>
        Public Overrides Function ToString() As String
            If _section Is Nothing Then
                Return MyBase.ToString
            Else
                Return String.Format("Create {0}", Me._section)
            End If
        End Function

        ''' <summary>
        ''' Relies on the base Clone returning a CreateSectionFeatureSection; DirectCast throws
        ''' InvalidCastException if it returns any other type.
        ''' </summary>
        Public Overrides Function Clone() As ProfileSection
            Dim scf = DirectCast(MyBase.Clone(), CreateSectionFeatureSection)
            Return scf
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Feature setting that carries a named argument value; its value type comes from the setting's
    ''' Type.
    ''' </summary>
    Public Class ActivityArgumentSection
        Inherits FeatureSettingSectionBase

#Region "Constructors"

        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub
#End Region

#Region "Properties"

        <IsEditableProperty>
        Public Overridable Property [ArgumentName]() As String
            Get
                Return Me.Property("ArgumentName").Value
            End Get
            Set(ByVal value As String)
                Me.Property("ArgumentName").Value = value
            End Set
        End Property

        ''' <summary>
        ''' Reports the setting's own Type as the type of its value.
        ''' </summary>
        Public Overrides ReadOnly Property ValueType As System.Type
            Get
                Return Me.Type
            End Get
        End Property

        ''' <summary>
        ''' New elements default their Type attribute to the full name of String, so a fresh
        ''' argument holds text until its type is changed.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Dim [namespace] As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
            Dim NamespaceAttName As XName = XNamespace.Xmlns + "cw"
            Dim element = New XElement([namespace] + "ActivityArgument")
            element.Add(New XAttribute("Id", Guid.NewGuid().ToString()))
            element.Add(New XAttribute("Type", GetType(String).FullName))
            element.Add(New XAttribute(NamespaceAttName, [namespace]))
            Return element
        End Function


#End Region

    End Class

    ''' <summary>
    ''' Feature setting whose value type comes from its own Type, with no extra properties of its
    ''' own.
    ''' </summary>
    Public Class FeatureSettingSection
        Inherits FeatureSettingSectionBase

#Region "Constructors"

        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub
#End Region

#Region "Properties"

        Public Overrides ReadOnly Property ValueType As System.Type
            Get
                Return Me.Type
            End Get
        End Property

        ''' <summary>
        ''' Same defaults as ActivityArgumentSection (new Id GUID, Type of String) but with the
        ''' FeatureSetting element name.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Dim [namespace] As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
            Dim NamespaceAttName As XName = XNamespace.Xmlns + "cw"
            Dim element = New XElement([namespace] + "FeatureSetting")
            element.Add(New XAttribute("Id", Guid.NewGuid().ToString()))
            element.Add(New XAttribute("Type", GetType(String).FullName))
            element.Add(New XAttribute(NamespaceAttName, [namespace]))
            Return element
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Built-in top-level container that lists the profile's features; the IsBuiltinSection
    ''' override marks it as built-in.
    ''' </summary>
    Public Class FeaturesSection
        Inherits AttachedXmlElementSection

#Region "Constructors"

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub
#End Region

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Fixed value for this built-in section, returned without reading the element.
        ''' </summary>
        Protected Overrides ReadOnly Property Index As Integer
            Get
                Return 8
            End Get
        End Property

        ''' <summary>
        ''' Reads from the profile's Features element rather than this section's own element.
        ''' SetActivityArgumentFeature and SetSectionPropertyFeature map to ActivityArgumentSection
        ''' and FeatureSettingSection, while nested feature elements use the ActivityArgument and
        ''' FeatureSetting names. Unknown names are skipped.
        ''' </summary>
        Public Overloads Overrides Sub CreateChildren()
            For Each childElement In Me.RootSection.Profile.Features.Elements
                Select Case childElement.Name.LocalName
                    Case "Feature"
                        AddChild(New UserDefinedFeatureSection(childElement), Nothing)
                    Case "CreateSectionFeature"
                        AddChild(New CreateSectionFeatureSection(childElement), Nothing)
                    Case "FileBasedFeature"
                        AddChild(New FileBasedFeatureSection(childElement), Nothing)
                    Case "BuiltinFeature"
                        AddChild(New BuiltinFeatureSection(childElement), Nothing)
                    Case "SetActivityArgumentFeature"
                        AddChild(New ActivityArgumentSection(childElement), Nothing)
                    Case "SetSectionPropertyFeature"
                        AddChild(New FeatureSettingSection(childElement), Nothing)
                End Select
            Next
            MyBase.CreateChildren()
        End Sub

#Region "Public Methods"

        ''' <summary>
        ''' The container element gets only the namespace declaration and no Id attribute, unlike
        ''' the feature elements.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Dim [namespace] As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
            Dim NamespaceAttName As XName = XNamespace.Xmlns + "cw"
            Dim element = New XElement([namespace] + "Features")
            element.Add(New XAttribute(NamespaceAttName, [namespace]))
            Return element
        End Function

#End Region

    End Class

End Namespace
