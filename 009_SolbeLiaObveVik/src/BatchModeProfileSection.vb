' Defines the batch-mode profile section: its settings, its child sections built from the profile
' XML, the parameter paths its variables use, and its command-line arguments. Each setting is a
' property that reads and writes an entry in the inherited property store under a string key.
' CreateChildren builds the columns, project variables, custom actions and for-each references
' sections and keeps them in fields that the read-only accessors return. CreateChildren must
' therefore run before those accessors are useful. GetParameterPaths and ProjectVariablePaths walk
' the child tree for variable targets and return their parameter paths. GetCommandLineArguments
' adds profile, target directory and document arguments to those of the base section.
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Xml.Linq
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Xml
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
    Partial Public MustInherit Class BatchModeProfileSection
Inherits UserDefinedProfileSection

    ''' <summary>
    ''' All four constructors only forward to the matching base constructor, so the parent may be a
    ''' ProfileSection or a ModesSection, or the section may be built from an XElement or with no
    ''' arguments.
    ''' </summary>
    Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Protected Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Protected Sub New()
        MyBase.New()
    End Sub

    Public Overrides ReadOnly Property SupportsCommandLineApplication() As Boolean
        Get
            ' This override reports the section as usable from the command line;
            ' GetCommandLineArguments below supplies the arguments.
            Return True
        End Get
    End Property


    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property Name() As String
        Get
            ' The store key is a literal string equal to the property name, so renaming the
            ' property leaves the stored key unchanged. Every setting in this class follows the
            ' same pattern.
            Return [Property]("Name").Value
        End Get
        Set(value As String)
            [Property]("Name").Value = value
        End Set
    End Property


    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property Description() As String
        Get
            Return [Property]("Description").Value
        End Get
        Set(value As String)
            [Property]("Description").Value = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("TargetDirectorySelector")>
    Public Property ShowTargetDirectorySelector As Boolean
        Get
            ' Boolean settings go through TypedProperty(Of Boolean), so the getter returns the
            ' converted TypedValue rather than the raw string Value.
            Return TypedProperty(Of Boolean)("ShowTargetDirectorySelector").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("ShowTargetDirectorySelector").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("TargetDirectorySelector")>
    Public Property CreateTargetDirectory As Boolean
        Get
            Return TypedProperty(Of Boolean)("CreateTargetDirectory").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("CreateTargetDirectory").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("TargetDirectorySelector")>
    Public Property RemoveMissingDirectoriesFromTargetDirectorySelector As Boolean
        Get
            Return TypedProperty(Of Boolean)("RemoveMissingDirectoriesFromTargetDirectorySelector").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("RemoveMissingDirectoriesFromTargetDirectorySelector").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property ShowTableViewByDefault() As Boolean
        Get
            Return TypedProperty(Of Boolean)("ShowTableViewByDefault").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("ShowTableViewByDefault").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other Behavior settings in this class, this property carries
    ''' ProfileSectionPropertyAttribute instead of IsEditableProperty.
    ''' </summary>
    <ProfileSectionPropertyAttribute>
    <PropertyCategory("Behavior")>
    Public Property CloseDocumentBeforeBatchProcess() As Boolean
        Get
            Return TypedProperty(Of Boolean)("CloseDocumentBeforeBatchProcess").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("CloseDocumentBeforeBatchProcess").TypedValue = value
        End Set
    End Property


    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property DoNotCheckComponentsByDefault As Boolean
        Get
            Return TypedProperty(Of Boolean)("DoNotCheckComponentsByDefault").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("DoNotCheckComponentsByDefault").TypedValue = value
        End Set
    End Property

#Region "Batch Callbacks"

    ''' <summary>
    ''' The three callback properties store ActivitySection references. All three are tagged with
    ''' the same BatchCallback reference kind and grouped under Callbacks.
    ''' </summary>
    <IsActivityReference("BatchCallback")>
    <PropertyCategory("Callbacks")>
    Public Property PreProcessActivity() As ActivitySection
        Get
            Return TypedProperty(Of ActivitySection)("PreProcessActivity").TypedValue
        End Get
        Set(value As ActivitySection)
            TypedProperty(Of ActivitySection)("PreProcessActivity").TypedValue = value
        End Set
    End Property

    <IsActivityReference("BatchCallback")>
    <PropertyCategory("Callbacks")>
    Public Property ForEachActivity() As ActivitySection
        Get
            Return TypedProperty(Of ActivitySection)("ForEachActivity").TypedValue
        End Get
        Set(value As ActivitySection)
            TypedProperty(Of ActivitySection)("ForEachActivity").TypedValue = value
        End Set
    End Property

    <IsActivityReference("BatchCallback")>
    <PropertyCategory("Callbacks")>
    Public Property PostProcessActivity() As ActivitySection
        Get
            Return TypedProperty(Of ActivitySection)("PostProcessActivity").TypedValue
        End Get
        Set(value As ActivitySection)
            TypedProperty(Of ActivitySection)("PostProcessActivity").TypedValue = value
        End Set
    End Property

#End Region

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property DefaultTargetDirectory() As DirectoryInfo
        Get
            ' The directory is stored as a typed DirectoryInfo value. GetCommandLineArguments does
            ' not read it.
            Return TypedProperty(Of DirectoryInfo)("DefaultTargetDirectory").TypedValue
        End Get
        Set(value As DirectoryInfo)
            TypedProperty(Of DirectoryInfo)("DefaultTargetDirectory").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property DrawingSearchMode As DrawingSearchMode
        Get
            Return TypedProperty(Of DrawingSearchMode)("DrawingSearchMode").TypedValue
        End Get
        Set(value As DrawingSearchMode)
            TypedProperty(Of DrawingSearchMode)("DrawingSearchMode").TypedValue = value
        End Set
    End Property


    Public ReadOnly Property CustomActions As BuiltinCustomActionSection
        Get
            ' The field is assigned in CreateChildren, which is also true of Columns,
            ' ProjectVariables and ForEachCustomActionReferences.
            Return _customActions
        End Get
    End Property

    Public ReadOnly Property ForEachCustomActionReferences As ForEachItemCustomActionReferencesSection
        Get
            Return _forEachCustomActionReferences
        End Get
    End Property

    ''' <summary>
    ''' Collects parameter paths from the variables of all VariableColumnSection children, skipping
    ''' columns without a variable. Only non-empty paths that contain "@" are returned, with
    ''' duplicates removed.
    ''' </summary>
    Public Function GetParameterPaths() As IEnumerable(Of String)
        Dim paths As New List(Of String)()
        ' The Where filter runs before Select, so a column without a variable is skipped and never
        ' reaches ResolveValueSources.
        For Each v As VariableSection In FindChildren(Of VariableColumnSection)().Where(Function(c) c.Variable IsNot Nothing).Select(Function(c) c.Variable)
            ' One variable can resolve to several targets, and each target adds one path,
            ' including empty ones that are filtered out later.
            For Each vt As VariableTargetSection In v.ResolveValueSources()
                paths.Add(vt.ParameterPath)
            Next
        Next
        ' Suppose one column has targets with paths "@Part.Mass", "" and "Desc", and a second
        ' column also yields "@Part.Mass". The result is then a single "@Part.Mass".
        Return paths.Where(Function(s) Not String.IsNullOrEmpty(s) AndAlso s.Contains("@")).[Distinct]()
    End Function

    Public ReadOnly Property Columns As BatchProfileColumnsSection
        Get
            Return _columns
        End Get
    End Property


    Public ReadOnly Property ProjectVariables As ProjectVariablesSection
        Get
            Return _projectVariables
        End Get
    End Property


    ''' <summary>
    ''' Holds Nothing until ProjectVariablePaths is first read, after which it holds the deferred
    ''' query.
    ''' </summary>
    Private _projectVariablePaths As IEnumerable(Of String)

    ''' <summary>
    ''' Project variables can be used anywhere... not just inside of the command of the activity. for example,  you can use project variables to specify options for an activity and also the command for the activity
    ''' </summary>
    Public ReadOnly Property ProjectVariablePaths As IEnumerable(Of String)
        Get
            ' The query is cached on first read but not materialized, so the Select and SelectMany
            ' steps run again each time the result is enumerated. Unlike GetParameterPaths, empty
            ' and duplicate paths are not filtered out.
            If _projectVariablePaths Is Nothing Then
                ' Targets here come from FindChildren on each variable rather than from
                ' ResolveValueSources. No filter is applied to pv.Variable, so a section whose
                ' Variable is Nothing makes enumeration throw at the SelectMany step.
                _projectVariablePaths = FindChildren(Of ProjectVariableSection)().Select(Function(pv) pv.Variable).SelectMany(Function(v) v.FindChildren(Of VariableTargetSection)()).Select(Function(t) t.ParameterPath)
            End If
            Return _projectVariablePaths
        End Get
    End Property

    ''' <summary>
    ''' The base children must be created first. Each section is then built from the elements with
    ''' its name in the profile schema namespace. The for-each references section is added without
    ''' an element.
    ''' </summary>
    Public Overrides Sub CreateChildren()
        MyBase.CreateChildren()
        ' Elements returns every direct child element with that local name and namespace. All
        ' three sections use the same namespace URI.
        _columns = AddChild(Of BatchProfileColumnsSection)(Element.Elements(XName.Get("Columns", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")))
        _projectVariables = AddChild(Of ProjectVariablesSection)(Element.Elements(XName.Get("ProjectVariables", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")))
        _customActions = AddChild(Of BuiltinCustomActionSection)(Element.Elements(XName.Get("CustomActions", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")))
        ' This section is created through the base AddChild overload that takes no elements.
        _forEachCustomActionReferences = MyBase.AddChild(Of ForEachItemCustomActionReferencesSection)()
    End Sub

    ''' <summary>
    ''' Extends the base arguments in a fixed order: profile id, then target directory, then
    ''' document. The profile id is wrapped in double quotes.
    ''' </summary>
    Public Overrides Function GetCommandLineArguments(variantName As String) As IEnumerable(Of ValueTuple(Of String, String))
        ' Enumerable.Append returns a new sequence each time and leaves the base sequence as it
        ' was. The result stays deferred until the caller enumerates it.
        Dim args As IEnumerable(Of ValueTuple(Of String, String)) = MyBase.GetCommandLineArguments(variantName)

        ' With Id "abc" this adds the pair ("-profile", "\"abc\""). With
        ' ShowTargetDirectorySelector False and variantName "RunForSpecificDocument", the result
        ' is the base pairs, then the profile pair, then the document pair.
        args = args.Append(New ValueTuple(Of String, String)("-profile", $"""{Id}"""))

        ' The target directory argument is added only when the profile shows the target directory
        ' selector.
        If ShowTargetDirectorySelector Then
            ' The argument value is a fixed literal and is not taken from DefaultTargetDirectory.
            args = args.Append(New ValueTuple(Of String, String)("--target-directory", """\\path\to\target\directory"""))
        End If

        ' Contains is an ordinal, case-sensitive match, and a Nothing variantName throws here.
        If variantName.Contains("ForSpecificDocument") Then
            args = args.Append(New ValueTuple(Of String, String)("-document", """\\path\to\document.SLDPRT"""))
        End If

        Return args
    End Function

End Class
End Namespace
