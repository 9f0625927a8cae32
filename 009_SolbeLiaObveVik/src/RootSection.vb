' Models the top-level section of a profile and a few mode sections that sit beneath it.
' RootSection wraps the profile's document element and reads header text and legacy script code
' directly from the XML. It exposes each built-in child section through its own property. It also
' fixes the order in which children are created and legacy data is migrated, and it builds the
' expression service whose parts and lookups come from the profile's variables and sections.
' CopyModeSection, ModesSection and PrintModeSection convert older XML layouts into typed child
' sections during legacy parsing.
Imports System.Data.SQLite
Imports System.IO
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library
Imports SolbeLia.Library.Xml
Imports Eval
Imports System.Windows
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Partial Public Class RootSection
    Inherits AttachedXmlElementSection

    ''' <summary>
    ''' Wraps the profile's document element and keeps the profile, which Profile returns and which
    ''' sections use to resolve relative paths.
    ''' </summary>
    Friend Sub New(profile As Profile)
      MyBase.New(profile.DocumentElement)
      Me._profile = profile
    End Sub

#Region "constructor"
    ''' <summary>
    ''' Unlike the profile constructor, this one builds the child elements at once and leaves
    ''' _profile as Nothing.
    ''' </summary>
    Friend Sub New(e As XElement)
      MyBase.New(e)
      CreateElements()
    End Sub
#End Region

#Region "properties"
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return True
      End Get
    End Property

    Private ReadOnly _profile As Profile
    Public ReadOnly Property Profile As Profile
      Get
        Return Me._profile
      End Get
    End Property

    ''' <summary>
    ''' Uses First, so a missing Header or ProfileDescription element raises
    ''' InvalidOperationException instead of returning Nothing.
    ''' </summary>
    Public Property ProfileDescription As String
      Get
        Return Me.Element.Elements(XName.Get("Header", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")).First.Elements(XName.Get("ProfileDescription", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")).First.Value
      End Get
      Set(value As String)
        Me.Element.Elements(XName.Get("Header", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")).First.Elements(XName.Get("ProfileDescription", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")).First.Value = value
      End Set
    End Property

    Public Property ProfileComments As String
      Get
        Return Me.Element.Elements(XName.Get("Header", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")).First.Elements(XName.Get("Comments", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")).First.Value
      End Get
      Set(value As String)
        Me.Element.Elements(XName.Get("Header", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")).First.Elements(XName.Get("Comments", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")).First.Value = value
      End Set
    End Property

    ''' <summary>
    ''' Reads Code inside Script from the ScriptHost namespace; a missing element or empty code both
    ''' come back as Nothing.
    ''' </summary>
    Public Property LegacyScript As String
      Get
        Dim scriptElement = Me.Element.Elements(XName.Get("Script", "http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd")).FirstOrDefault()

        If scriptElement Is Nothing Then
          Return Nothing
        Else
          Dim codeElement = scriptElement.Elements(XName.Get("Code", "http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd")).FirstOrDefault
          If codeElement Is Nothing Then Return Nothing
          If String.IsNullOrEmpty(codeElement.Value) Then Return Nothing
          Return codeElement.Value
        End If
      End Get
      Set(value As String)
        ' Changes XML only when both Script and Code exist: a null or empty value removes the
        ' whole Script element, and nothing is created when they are absent.
        Dim scriptElement = Me.Element.Elements(XName.Get("Script", "http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd")).FirstOrDefault()

        If scriptElement IsNot Nothing Then
          Dim codeElement = scriptElement.Elements(XName.Get("Code", "http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd")).FirstOrDefault
          If codeElement IsNot Nothing Then
            If String.IsNullOrEmpty(Value) Then
              scriptElement.Remove()
            Else
              codeElement.Value = Value
            End If
          End If
        End If
      End Set
    End Property

    ''' <summary>
    ''' Derived from the runtime type name up to its last "Section"; for example, "RootSection"
    ''' yields "Root".
    ''' </summary>
    Public Overrides ReadOnly Property Id As String
      Get
        Return Me.GetType.Name.Substring(0, Me.GetType.Name.LastIndexOf("Section"))
      End Get
    End Property

#End Region

    Private _variables As VariablesSection
    Public ReadOnly Property Variables As VariablesSection
      Get
        Return _variables
      End Get
    End Property

    Private _numberGenerators As NumberGeneratorsSection
    Public ReadOnly Property NumberGenerators As NumberGeneratorsSection
      Get
        Return _numberGenerators
      End Get
    End Property

    Private _sharedActivities As SharedActivitiesSection
    Public ReadOnly Property SharedActivities As SharedActivitiesSection
      Get
        Return _sharedActivities
      End Get
    End Property

    Private _globalClassifications As GlobalClassificationsSection
    Public ReadOnly Property Classifications As GlobalClassificationsSection
      Get
        Return Me._globalClassifications
      End Get
    End Property

    Private _customActions As GlobalCustomActionsSection
    Public ReadOnly Property CustomActions As GlobalCustomActionsSection
      Get
        Return Me._customActions
      End Get
    End Property


    Private _connections As ConnectionsSection
    Public ReadOnly Property Connections As ConnectionsSection
      Get
        Return Me._connections
      End Get

    End Property

    Private _fileNames As FileNamesSection
    Public ReadOnly Property FileNames As FileNamesSection
      Get
        Return Me._fileNames
      End Get
    End Property

    Private _directoryNames As DirectoryNamesSection
    Public ReadOnly Property DirectoryNames As DirectoryNamesSection
      Get
        Return Me._directoryNames
      End Get
    End Property

    Private _modes As ModesSection
    Public ReadOnly Property Modes As ModesSection
      Get
        Return _modes
      End Get
    End Property

    Private _lists As ListsSection
    Public ReadOnly Property Lists As ListsSection
      Get
        Return _lists
      End Get
    End Property

    Private _features As FeaturesSection
    Public ReadOnly Property Features As FeaturesSection
      Get
        Return Me._features
      End Get
    End Property

    Private _environments As EnvironmentsSection
    Public ReadOnly Property Environments As EnvironmentsSection
      Get
        Return Me._environments
      End Get
    End Property

    ''' <summary>
    ''' Migrates legacy XML in a fixed order: file-name and directory-name sections first, then
    ''' every other child, then a Rebuild. After that come all classification sections and a second
    ''' Rebuild.
    ''' </summary>
    Friend Sub ParseLegacyData()
      ' The child list is copied before any parsing, so children added while parsing are not
      ' visited by the loop below.
      Dim deepSearchAllChildren = Me.Children.ToArray
      Dim fileNamesChild = Me.FindChildren(Of FileNamesSection)(Nothing).FirstOrDefault
      If fileNamesChild IsNot Nothing Then fileNamesChild.ForceParseLegacyData()
      Dim directoryNamesChild = Me.FindChildren(Of DirectoryNamesSection)(Nothing).FirstOrDefault
      If directoryNamesChild IsNot Nothing Then directoryNamesChild.ForceParseLegacyData()

      For Each child In deepSearchAllChildren
        'skipping file/dirname sections because they were parsed above
        If TypeOf child IsNot FileNamesSection And TypeOf child IsNot DirectoryNamesSection Then
          child.ForceParseLegacyData()
        End If
      Next

      ' Rebuild runs before the classification pass, so the search below works on the tree
      ' produced by the first pass.
      Me.Rebuild()

      Dim allclassificationSection = Me.FindChildren(Of ClassificationsSection)(Nothing)
      If allclassificationSection IsNot Nothing Then
        For Each child In allclassificationSection
          child.ForceParseLegacyData()
        Next
        Me.Rebuild()
      End If
    End Sub

    ''' <summary>
    ''' Creates every child's children, doing features last, then arranges the XML so that Lists
    ''' follows Header and Features follows Lists.
    ''' </summary>
    Public Overrides Sub CreateChildren()
      CreateElements()

      ' Features is left out here and handled after the loop; ToArray snapshots the children so
      ' creation can change the collection safely.
      For Each child In Me.Children.Except(New ProfileSection() {_features}).ToArray
        child.CreateChildren()
      Next
      _features.CreateChildren()

      Dim header = Me.Element.Elements(XName.Get("Header", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")).FirstOrDefault
      ' Lists is inserted right after Header only when its element is not yet attached to a
      ' document.
      If _lists.Element.Parent Is Nothing Then
        header.AddAfterSelf(_lists.Element)
      End If

      ' Detaching first makes AddAfterSelf move the element; in LINQ to XML, adding an element
      ' that still has a parent adds a copy instead.
      If _features.Element.Parent IsNot Nothing Then
        _features.Element.Remove()
      End If

      _lists.Element.AddAfterSelf(_features.Element)
    End Sub

    ''' <summary>
    ''' Supplies the converters that map expression parts to profile objects: variables by reference
    ''' or by name, any section by reference, and separators.
    ''' </summary>
    Private Function CreateExpressionConverters() As IEnumerable(Of IExpressionPartConverter)
      Return New List(Of IExpressionPartConverter) From {
                New VariableReferenceConverter(Function(ref) Variables.FindChild(Of VariableSection)(ref)),
                New VariableNameReferenceConverter(Function(ref) Variables.FindVariableByName(ref)),
                New ProfileSectionConverter(Function(ref) Me.FindChild(Of ProfileSection)(ref)),
                New SeparatorConverter()}
    End Function

    ''' <summary>
    ''' The parts function runs each time the service calls it, so new variables show up without
    ''' rebuilding the service. It lists every variable plus a "-" separator, and references are
    ''' resolved through FindChild with False as the second argument.
    ''' </summary>
    Public Function CreateProfileExpressionService() As IExpressionService

      Return New ExpressionService(
        Function()
          Dim availableParts As New List(Of ExpressionPart)

          For Each variable In Me.Variables.AllVariables
            Dim variablePart = New VariableSectionPart(variable)
            availableParts.Add(variablePart)
          Next

          availableParts.Add(New SeparatorPart("-"))
          Return availableParts
        End Function,
        Function(ref)
          Return FindChild(ref, False)
        End Function, CreateExpressionConverters())

    End Function

    ''' <summary>
    ''' Returns sections created by a feature but no longer attached to a parent, followed by
    ''' sections whose parent is of the wrong type. Concat does not remove duplicates, so a section
    ''' in both groups appears twice.
    ''' </summary>
    Friend Function GetBrokenSections() As IEnumerable(Of ProfileSection)

      Return AllSections.Where(Function(s) (s.CreatedByFeature IsNot Nothing) AndAlso (s.Parent Is Nothing)). _
        Concat(AllSections.Where(Function(s) s.HasWrongTypeOfParent). _
        Select(Function(s) s))
    End Function

  End Class

  ''' <summary>
  ''' A batch-process mode whose legacy CopyProfile elements become CopyProfileSection children.
  ''' </summary>
  Public Class CopyModeSection
    Inherits BatchProcessModeSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Always reports False, and the setter ignores whatever value it is given.
    ''' </summary>
    Public Overrides Property ShowTableViewsByDefault As Boolean
      Get
        Return False
      End Get
      Set(value As Boolean)
      End Set
    End Property

    ''' <summary>
    ''' Turns its own CopyProfile elements into typed children before the base class handles the
    ''' rest of the legacy data.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
      Me.ParseLegacyData(Of CopyProfileSection)(Me.Element.Elements(XName.Get("CopyProfile", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")), "Copy profiles", Nothing)
      MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      Return <cw:CopyMode Id=<%= Guid.NewGuid().ToString() %>/>
    End Function

  End Class

  Public Class ModesSection
    Inherits BuiltinProfileSection

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Friend Sub New()
      MyBase.New
    End Sub

    ''' <summary>
    ''' Detaches its element from the parent first, then sorts each child by local name: CopyMode
    ''' and PrintMode get their typed sections, and any other name becomes a UserDefinedModeSection.
    ''' ToArray snapshots the children because parsing may change them.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
      If Me.Element.Parent IsNot Nothing Then Me.Element.Remove()
      For Each child In Me.Element.Elements.ToArray

        If child.Name.LocalName = "CopyMode" Then
          Me.ParseLegacyData(Of CopyModeSection)(New XElement() {child}, "Modes", Nothing)
        ElseIf child.Name.LocalName = "PrintMode" Then
          Me.ParseLegacyData(Of PrintModeSection)(New XElement() {child}, "Modes", Nothing)
        Else
          Me.ParseLegacyData(Of UserDefinedModeSection)(New XElement() {child}, "Modes", Nothing)
        End If

      Next

      MyBase.ParseLegacyData()
    End Sub

    ''' <summary>
    ''' Returns the first PropertiesModeSection found, or Nothing when there is none.
    ''' </summary>
    Public ReadOnly Property Properties() As PropertiesModeSection
      Get
        Return Me.FindChildren(Of PropertiesModeSection)(Nothing).FirstOrDefault
      End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
      Return <cw:Modes/>
    End Function

  End Class

  Public Class PrintModeSection
    Inherits BatchProcessModeSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Always reports False, and the setter ignores whatever value it is given.
    ''' </summary>
    Public Overrides Property ShowTableViewsByDefault As Boolean
      Get
        Return False
      End Get
      Set(value As Boolean)
      End Set
    End Property

#Region "user properties"

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property CloseDocumentBehavior As CloseDocumentBehavior
      Get
        Return Me.TypedProperty(Of CloseDocumentBehavior)("CloseDocumentBehavior").TypedValue
      End Get
      Set(value As CloseDocumentBehavior)
        Me.TypedProperty(Of CloseDocumentBehavior)("CloseDocumentBehavior").TypedValue = value
      End Set
    End Property

#End Region

    Protected Overrides Function CreateElement() As XElement
      Return <cw:PrintMode Id=<%= Guid.NewGuid().ToString() %>/>
    End Function

    ''' <summary>
    ''' After turning PrintProfile elements into children, renames generated names. For example,
    ''' "PrintMode2" becomes "ExportMode2" when the part after "PrintMode" passes
    ''' Expressions.IsNumeric, while "PrintModeA" is left unchanged.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
      Me.ParseLegacyData(Of PrintProfileSection)(Me.Element.Elements(XName.Get("PrintProfile", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")), "Print profiles", Nothing)
      Dim nameAttribute = Me.Element.Attribute("Name")
      If nameAttribute IsNot Nothing AndAlso Not String.IsNullOrEmpty(nameAttribute.Value) Then
        Dim oldNodeName = "PrintMode"
        If nameAttribute.Value.StartsWith(oldNodeName) AndAlso Expressions.IsNumeric(nameAttribute.Value.Substring(oldNodeName.Length)) Then
          nameAttribute.Value = nameAttribute.Value.Replace(oldNodeName, "ExportMode")
        End If
      End If
      MyBase.ParseLegacyData()
    End Sub

  End Class


End Namespace
