Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A workflow (XAML activity) kept in the profile. Hooks, commands and variable types refer to
    ''' it by Id.
    ''' </summary>
    Public Class ActivitySection
        Inherits UserDefinedProfileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property Name As String
            Get
                Return [Property]("Name").Value
            End Get
            Set(value As String)
                [Property]("Name").Value = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property Description As String
            Get
                Return [Property]("Description").Value
            End Get
            Set(value As String)
                [Property]("Description").Value = value
            End Set
        End Property

        ''' <summary>
        ''' The kind of hook the activity serves (OnCommand, OnApply, UpdateTable, ...); an
        ''' ActivityTypeSection of the same type holds it.
        ''' </summary>
        Public Property Type As String
            Get
                Return If(Element.@Type, String.Empty)
            End Get
            Set(value As String)
                Element.@Type = value
            End Set
        End Property

        ''' <summary>
        ''' The workflow as XAML text: the element the activity element holds, or its text.
        ''' </summary>
        Public Property Implementation As String
            Get
                Dim xaml = Element.Elements().FirstOrDefault()
                If xaml IsNot Nothing Then Return xaml.ToString()
                Return Element.Value
            End Get
            Set(value As String)
                Element.Nodes().Remove()
                If Not String.IsNullOrEmpty(value) Then Element.Add(XElement.Parse(value))
            End Set
        End Property

        ''' <summary>
        ''' Takes the designer's debug symbols out of the workflow; caller names who asks, for the trace.
        ''' </summary>
        Public Sub RemoveDebugSymbols(caller As String)
            Dim xaml = Element.Elements().FirstOrDefault()
            If xaml Is Nothing Then Return
            Trace.WriteLine($"Removing debug symbols ({caller})")
            RemoveDebugSymbols(xaml)
        End Sub

        ''' <summary>
        ''' Removes the DebugSymbol.Symbol attributes of the workflow debugger from the element.
        ''' </summary>
        Public Shared Sub RemoveDebugSymbols(element As XElement)
            element.DescendantsAndSelf().Attributes().Where(Function(a) a.Name.LocalName = "DebugSymbol.Symbol").Remove()
        End Sub

        Public Overrides ReadOnly Property DisplayName As String
            Get
                If String.IsNullOrEmpty(Name) Then Return MyBase.DisplayName
                Return Name
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("Activity", ProfileXmlSchemas.Xmlns), New XAttribute("Id", Guid.NewGuid().ToString()))
        End Function

    End Class

    ''' <summary>
    ''' Holds the classifications of a mode; fixed classifications and rules look it up as their
    ''' parent.
    ''' </summary>
    Public Class ClassificationsSection
        Inherits BuiltinProfileSection

        Private _unclassifiedClassification As UnclassifiedClassificationSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' The root of the fixed classifications (documents, models, parts, ...), under which the
        ''' user's classifications derive.
        ''' </summary>
        Public ReadOnly Property UnclassifiedClassification As UnclassifiedClassificationSection
            Get
                Return _unclassifiedClassification
            End Get
        End Property

        Public Overrides Sub CreateChildren()
            _unclassifiedClassification = AddChild(Of UnclassifiedClassificationSection)(Element.Elements(XName.Get("Unclassified", ProfileXmlSchemas.Xmlns)))
            MyBase.CreateChildren()
        End Sub

        ''' <summary>
        ''' The parameter paths that evaluating any of these classifications reads.
        ''' </summary>
        Public Function ResolveReferencedParameterPaths() As IEnumerable(Of String)
            Return FindChildren(Of ClassificationSectionBase)().SelectMany(Function(c) c.ResolveReferencedParameterPaths()).Distinct().ToList()
        End Function

        ''' <summary>
        ''' The Ids of the variables of every classification that applies to the selection.
        ''' </summary>
        Public Function GetVariableIdsFor(selection As Interfaces.Cad.ISelection) As ISet(Of String)
            Dim result As New HashSet(Of String)
            For Each classification In FindChildren(Of ClassificationSectionBase)()
                If classification.AppliesTo(selection, ClassificationSectionBase.DummyLogger.Instance) Then
                    result.UnionWith(classification.ResolveReferencedVariables().Select(Function(v) v.Id))
                End If
            Next
            Return result
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("Classifications", ProfileXmlSchemas.Xmlns))
        End Function

    End Class

    Public Class PartsClassificationSection
        Inherits PartsClassificationSectionBase

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub

        Public Overrides ReadOnly Property ClassificationBitmask As Interfaces.Cad.ClassificationBitmask
            Get
                Return Interfaces.Cad.ClassificationBitmask.Part
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("Parts", ProfileXmlSchemas.Xmlns))
        End Function
    End Class

    Public Class AssembliesClassificationSection
        Inherits DocumentClassificationSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub

        Public Overrides ReadOnly Property ClassificationBitmask As Interfaces.Cad.ClassificationBitmask
            Get
                Return Interfaces.Cad.ClassificationBitmask.Assembly
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("Assemblies", ProfileXmlSchemas.Xmlns))
        End Function
    End Class

    Public Class DrawingsClassificationSection
        Inherits DocumentClassificationSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub

        Public Overrides ReadOnly Property ClassificationBitmask As Interfaces.Cad.ClassificationBitmask
            Get
                Return Interfaces.Cad.ClassificationBitmask.Drawing
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("Drawings", ProfileXmlSchemas.Xmlns))
        End Function
    End Class

    Public Class FeaturesClassificationSection
        Inherits FeatureClassificationBase

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub

        Public Overrides ReadOnly Property ClassificationBitmask As Interfaces.Cad.ClassificationBitmask
            Get
                Return Interfaces.Cad.ClassificationBitmask.Feature
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("Features", ProfileXmlSchemas.Xmlns))
        End Function
    End Class

    Public Class ItemsClassificationSection
        Inherits FixedClassificationSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub

        Public Overrides ReadOnly Property ClassificationBitmask As Interfaces.Cad.ClassificationBitmask
            Get
                Return Interfaces.Cad.ClassificationBitmask.Item
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("Items", ProfileXmlSchemas.Xmlns))
        End Function
    End Class

    ''' <summary>
    ''' The profile's connections (vaults, platforms); a child of the root section.
    ''' </summary>
    Public Class ConnectionsSection
        Inherits BuiltinProfileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        Protected Overrides Sub ParseLegacyData()
            ParseLegacyData(Of EpdmVaultSection)(Element.Elements(XName.Get("EpdmVault", ProfileXmlSchemas.Xmlns)), "Connections", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Public ReadOnly Property AllEpdmConnections As IEnumerable(Of EpdmVaultSection)
            Get
                Return FindChildren(Of EpdmVaultSection)(Nothing)
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("Connections", ProfileXmlSchemas.Xmlns))
        End Function

    End Class

    Partial Public Class RootSection

        ''' <summary>
        ''' Makes the builtin sections of the profile from their elements (or new ones where the
        ''' profile has none); only the first call does anything.
        ''' </summary>
        Private Sub CreateElements()
            If _variables IsNot Nothing Then Return
            Dim cw = ProfileXmlSchemas.Xmlns
            Dim fn = "http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd"
            ' FeaturesSection reads the profile's own Features element.
            If Element.Element(XName.Get("Features", cw)) Is Nothing Then Element.Add(New XElement(XName.Get("Features", cw)))
            _variables = AddChild(Of VariablesSection)(Element.Elements(XName.Get("VariableDefinitions", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")))
            _numberGenerators = AddChild(Of NumberGeneratorsSection)(Element.Elements(XName.Get("NumberGenerators", cw)))
            _sharedActivities = AddChild(Of SharedActivitiesSection)(Element.Elements(XName.Get("Activities", cw)))
            _globalClassifications = AddChild(Of GlobalClassificationsSection)(Element.Elements(XName.Get("GlobalClassifications", cw)))
            _customActions = AddChild(Of GlobalCustomActionsSection)(Element.Elements(XName.Get("CustomActions", cw)))
            _connections = AddChild(Of ConnectionsSection)(Element.Elements(XName.Get("Connections", cw)))
            _fileNames = AddChild(Of FileNamesSection)(Element.Elements(XName.Get("FileNameDefinitions", fn)))
            _directoryNames = AddChild(Of DirectoryNamesSection)(Element.Elements(XName.Get("DirectoryNameDefinitions", fn)))
            _modes = AddChild(Of ModesSection)(Element.Elements(XName.Get("Modes", cw)))
            _lists = AddChild(Of ListsSection)(Element.Elements(XName.Get("Lists", cw)))
            _features = AddChild(Of FeaturesSection)(Element.Elements(XName.Get("Features", cw)))
            _environments = AddChild(Of EnvironmentsSection)(Element.Elements(XName.Get("Environments", cw)))
        End Sub

    End Class

    ''' <summary>
    ''' The card buttons of an EPDM vault.
    ''' </summary>
    Public Class EpdmCardButtonsSection
        Inherits BuiltinProfileSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub

        Protected Overrides Sub ParseLegacyData()
            If Element.Parent IsNot Nothing Then Element.Remove()
            ParseLegacyData(Of EpdmCardButtonSection)(Element.Elements(XName.Get("EpdmCardButtonDefinition", ProfileXmlSchemas.Xmlns)), "Card buttons", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("CardButtons", ProfileXmlSchemas.Xmlns))
        End Function

    End Class

    ''' <summary>
    ''' The web lists of the profile, kept on the Lists element like the file and database lists.
    ''' </summary>
    Public Class HttpListsSection
        Inherits ListTypeSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub

        Protected Overrides Sub ParseLegacyData()
            ParseLegacyData(Of HttpConnectionSection)(Element.Elements(XName.Get("HttpConnection", ProfileXmlSchemas.Xmlns)), "Http connections", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("Lists", ProfileXmlSchemas.Xmlns))
        End Function

    End Class

    ''' <summary>
    ''' A row of a regular list.
    ''' </summary>
    Public Class TableRowSection
        Inherits UserDefinedProfileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("TableRow", ProfileXmlSchemas.Xmlns), New XAttribute("Id", Guid.NewGuid().ToString()))
        End Function

        ''' <summary>
        ''' The row's value in the column of the given id, kept in a TableRowValue element.
        ''' </summary>
        Default Public Shadows Property Value(columnRef As String) As String
            Get
                Return Element.Elements(XName.Get("TableRowValue", ProfileXmlSchemas.Xmlns)).FirstOrDefault(Function(e) e.@ColumnRef = columnRef)?.@Value
            End Get
            Set(value As String)
                Dim rowValue = Element.Elements(XName.Get("TableRowValue", ProfileXmlSchemas.Xmlns)).FirstOrDefault(Function(e) e.@ColumnRef = columnRef)
                If rowValue Is Nothing Then
                    rowValue = New XElement(XName.Get("TableRowValue", ProfileXmlSchemas.Xmlns), New XAttribute("ColumnRef", columnRef))
                    Element.Add(rowValue)
                End If
                rowValue.@Value = value
            End Set
        End Property

        ''' <summary>
        ''' The columns of the list the row belongs to.
        ''' </summary>
        Public ReadOnly Property Columns As IEnumerable(Of DataColumnSectionBase)
            Get
                Return FindParent(Of ListSection)().Columns
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return TypeName
            End Get
        End Property

    End Class

    Partial Public Class RegularListSection

        ''' <summary>
        ''' The list's data: its rows.
        ''' </summary>
        Public ReadOnly Property Data As IEnumerable(Of TableRowSection)
            Get
                Return Rows
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The columns of a batch (print) profile.
    ''' </summary>
    Public Class BatchProfileColumnsSection
        Inherits BuiltinProfileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' A feature read from its own file, listed under the profile's features.
    ''' </summary>
    Public Class FileBasedFeatureSection
        Inherits ExternalFeatureSection

        Private _document As FeatureDocument

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The feature file (.cwfx); a relative name is taken from the profile's folder.
        ''' </summary>
        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property FileName As String
            Get
                Return [Property]("FileName").Value
            End Get
            Set(value As String)
                [Property]("FileName").Value = value
            End Set
        End Property

        Public Overridable ReadOnly Property FullPath As String
            Get
                Dim name = FileName
                If String.IsNullOrEmpty(name) OrElse (IO.Path.IsPathRooted(name) AndAlso IO.File.Exists(name)) Then Return name
                Dim profile = If(RootSection Is Nothing, Nothing, RootSection.Profile)
                If profile Is Nothing OrElse String.IsNullOrEmpty(profile.DirectoryName) Then Return name
                ' A file under the profile folder is stored with the separator in front ("\f\a.cwfx").
                Return IO.Path.Combine(profile.DirectoryName, name.TrimStart("\"c, "/"c))
            End Get
        End Property

        Public Overrides ReadOnly Property ParsedFeature As FeatureSection
            Get
                If _document Is Nothing Then Return Nothing
                Return _document.Root
            End Get
        End Property

        ''' <summary>
        ''' Reads the feature file again and puts its feature under this section; a missing file
        ''' leaves no feature.
        ''' </summary>
        Public Sub Reload()
            Dim previous = ParsedFeature
            If previous IsNot Nothing AndAlso previous.Parent Is Me Then previous.Remove()
            _document = Nothing
            Dim path = FullPath
            If String.IsNullOrEmpty(path) OrElse Not IO.File.Exists(path) Then Return
            Dim document As New FeatureDocument()
            document.Load(path)
            _document = document
            AddChild(document.Root)
        End Sub

        Public Overrides Sub CreateChildren()
            Reload()
            MyBase.CreateChildren()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("FileBasedFeature", ProfileXmlSchemas.Xmlns), New XAttribute("Id", Guid.NewGuid().ToString()))
        End Function

    End Class

    ''' <summary>
    ''' A feature that comes with the program: its file is found under the "Features" folder
    ''' beside the assembly that holds ProfileSection.
    ''' </summary>
    Public Class BuiltinFeatureSection
        Inherits FileBasedFeatureSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The first file of this name in the folder tree of the built-in features.
        ''' </summary>
        Public Overrides ReadOnly Property FullPath As String
            Get
                Dim folder = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ProfileSection).Assembly.Location), "Features")
                If String.IsNullOrEmpty(FileName) OrElse Not IO.Directory.Exists(folder) Then Return Nothing
                Return IO.Directory.GetFiles(folder, FileName, IO.SearchOption.AllDirectories).FirstOrDefault()
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("BuiltinFeature", ProfileXmlSchemas.Xmlns), New XAttribute("Id", Guid.NewGuid().ToString()))
        End Function

    End Class

    ''' <summary>
    ''' A section that refers to a classification, by reference and resolved.
    ''' </summary>
    Public Interface IClassificationReferringSection
        Property ClassificationRef As String
        Property Classification As ClassificationSectionBase
    End Interface

    ''' <summary>
    ''' The text shown for an enum member in the profile editor.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field)>
    Public Class PropertyTextAttribute
        Inherits Attribute

        Public Sub New(text As String)
            Me.Text = text
        End Sub

        Public ReadOnly Property Text As String
    End Class

    ''' <summary>
    ''' The XML namespace of the profile schema.
    ''' </summary>
    Public NotInheritable Class ProfileXmlSchemas
        Public Const Xmlns As String = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"

        Private Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' How the copy mode copies a model tree: its columns, project variables and custom actions.
    ''' </summary>
    Public Class CopyProfileSection
        Inherits BatchModeProfileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        Public Overrides ReadOnly Property CommandLineApplicationCommand As String
            Get
                Return "Copy"
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("CopyProfile", ProfileXmlSchemas.Xmlns), New XAttribute("Id", Guid.NewGuid().ToString()))
        End Function
    End Class

    ''' <summary>
    ''' Turns a "ref:&lt;Id&gt;" part of an expression back into the section with that Id.
    ''' </summary>
    Public Class ProfileSectionConverter
        Inherits ExpressionPartConverter(Of ProfileSection)

        Public Sub New(getObject As Func(Of String, ProfileSection))
            MyBase.New("ref", getObject)
        End Sub

        Protected Overrides Function CreatePart(o As ProfileSection) As Library.ExpressionPart
            Return New ProfileSectionPart(o)
        End Function
    End Class

    Partial Public Class RootSection
        ''' <summary>
        ''' Every workflow of the profile, wherever it is kept.
        ''' </summary>
        Public ReadOnly Property ActivitySections As IEnumerable(Of ActivitySection)
            Get
                Return FindChildren(Of ActivitySection)()
            End Get
        End Property
    End Class

    Partial Public Class VariableSection
        ''' <summary>
        ''' How the variable gets its default value; Nothing where it has none.
        ''' </summary>
        Public ReadOnly Property DefaultValueType As DefaultValueType
            Get
                Dim defaultValue = FindImmediateChildren(Of VariableDefaultValueSection)(Nothing).FirstOrDefault()
                If defaultValue Is Nothing Then Return Nothing
                Return defaultValue.DefaultValueType
            End Get
        End Property

        ''' <summary>
        ''' The Id of the workflow that checks the variable's value.
        ''' </summary>
        <IsActivityReference("Validation")>
        <PropertyCategory("Validation")>
        Public Property ValidationActivityRef As String
            Get
                Return [Property]("ValidationActivityRef").Value
            End Get
            Set(value As String)
                [Property]("ValidationActivityRef").Value = value
            End Set
        End Property
    End Class

    Partial Public Class VariableDefaultValueSection
        Public ReadOnly Property DefaultValueType As DefaultValueType
            Get
                Return _defaultValueType
            End Get
        End Property
    End Class

    Partial Public MustInherit Class ListSection
        ''' <summary>
        ''' The name of a profile element.
        ''' </summary>
        Protected Shared Function GetName(localName As String) As XName
            Return XName.Get(localName, ProfileXmlSchemas.Xmlns)
        End Function
    End Class

    Partial Public Class EpdmVaultSection
        ''' <summary>
        ''' The vault's name, as the sections that point at a vault show it.
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                Return VaultName
            End Get
        End Property
    End Class

    Public NotInheritable Class Constants

        ''' <summary>
        ''' The last part of the parameter path of values kept outside the document's own
        ''' parameters ("Author@SummaryInfo", "Weight@Material", ...).
        ''' </summary>
        Public NotInheritable Class InternalPropertyTypes
            Public Const SummaryInfoType As String = "SummaryInfo"
            Public Const MaterialType As String = "Material"
            Public Const SettingType As String = "Settings"
            Public Const AttributeType As String = "Attributes"
            Public Const TemporaryVariableType As String = "TemporaryVariables"
            Public Const ActivityVariableType As String = "ActivityVariables"
            Public Const EpdmVariableType As String = "EpdmVariables"

            Private Sub New()
            End Sub
        End Class

        Private Sub New()
        End Sub
    End Class

    Partial Public Class VariableRuleSection
        Public Enum VariableRuleOperator
            Equals
            Contains
            StartsWith
            EndsWith
            IsEmpty
        End Enum
    End Class

End Namespace

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' What a default value type asks for when it computes a variable's default value.
    ''' </summary>
    Public Interface IDefaultValueProvider
    End Interface

End Namespace
