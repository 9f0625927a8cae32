' Builds the profile sections that hold activities and the rules that classify a selection, all
' stored in the profile XML. ModeActivitiesSection and SharedActivitiesSection each build a fixed
' set of ActivityTypeSection children, and every child shares its parent's Activities element.
' Each type section separates its Activity elements by their Type attribute: it writes that
' attribute on children it adds and filters on it when reading legacy data. Each rule section
' creates its own XML element with a new Guid Id and answers AppliesTo for a selection. Rule
' settings are read and written through named, typed properties of the base section.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Xml
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class ModeActivitiesSection
    Inherits ActivitiesSection

    Friend Sub New()
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public ReadOnly Property UpdateTable As ActivityTypeSection
        Get
            Return _updateTable
        End Get
    End Property

    Public ReadOnly Property PostProcessTable As ActivityTypeSection
        Get
            Return _postProcessTable
        End Get
    End Property

    Public ReadOnly Property OnCommand As ActivityTypeSection
        Get
            Return _onCommand
        End Get
    End Property

    Public ReadOnly Property OnSelectionChanged As ActivityTypeSection
        Get
            Return _onSelectionChanged
        End Get
    End Property

    Public ReadOnly Property OnVariableValueChanged As ActivityTypeSection
        Get
            Return _onVariableValueChanged
        End Get
    End Property

    Public ReadOnly Property OnApply As ActivityTypeSection
        Get
            Return _onApply
        End Get
    End Property

    Public ReadOnly Property OnCancel As ActivityTypeSection
        Get
            Return _onCancel
        End Get
    End Property

    Public ReadOnly Property SubRoutine As ActivityTypeSection
        Get
            Return _subroutine
        End Get
    End Property

    Public ReadOnly Property OnSaveAs As ActivityTypeSection
        Get
            Return _onSaveAs
        End Get
    End Property

    Public ReadOnly Property ContextMenu As ActivityTypeSection
        Get
            Return _contextMenu
        End Get
    End Property

    Public ReadOnly Property CommandLine As ActivityTypeSection
        Get
            Return _commandLine
        End Get
    End Property

    Public ReadOnly Property EpdmHooks As ActivityTypeSection
        Get
            Return _epdmHooks
        End Get
    End Property

    Public ReadOnly Property EpdmCardButtons As ActivityTypeSection
        Get
            Return _epdmCardButtons
        End Get
    End Property

    Public ReadOnly Property EpdmCommands As ActivityTypeSection
        Get
            Return _epdmCommands
        End Get
    End Property

    Public ReadOnly Property EpdmTasks As ActivityTypeSection
        Get
            Return _epdmTasks
        End Get
    End Property

    Public ReadOnly Property CreateItem As ActivityTypeSection
        Get
            Return _createItem
        End Get
    End Property

    Public ReadOnly Property CreateItemReference As ActivityTypeSection
        Get
            Return _createItemReference
        End Get
    End Property

    Public ReadOnly Property BatchCallback As ActivityTypeSection
        Get
            Return _batchCallback
        End Get
    End Property

    Public Overrides Sub CreateChildren()
        ' Detaches this section's element from any XML parent before the children are built; an
        ' element that has no parent is left as it is.
        If Element.Parent IsNot Nothing Then Element.Remove()
        ' Every type section gets this same element. The type string becomes the Type attribute
        ' written on its activities and the prefix of its Id, so renaming a string changes which
        ' existing Activity elements it matches.
        _contextMenu = New ActivityTypeSection(Element, "ContextMenu")
        AddChild(_contextMenu)
        _commandLine = New ActivityTypeSection(Element, "CommandLine")
        AddChild(_commandLine)
        _epdmHooks = New ActivityTypeSection(Element, "EpdmHook")
        AddChild(_epdmHooks)
        _epdmCommands = New ActivityTypeSection(Element, "EpdmCommand")
        AddChild(_epdmCommands)
        _epdmTasks = New ActivityTypeSection(Element, "EpdmTask")
        AddChild(_epdmTasks)
        _epdmCardButtons = New ActivityTypeSection(Element, "EpdmCardButton")
        AddChild(_epdmCardButtons)
        _onCommand = New ActivityTypeSection(Element, "OnCommand")
        AddChild(_onCommand)
        _onSelectionChanged = New ActivityTypeSection(Element, "OnSelectionChanged")
        AddChild(_onSelectionChanged)
        _onVariableValueChanged = New ActivityTypeSection(Element, "OnVariableValueChanged")
        AddChild(_onVariableValueChanged)
        _onApply = New ActivityTypeSection(Element, "OnApply")
        AddChild(_onApply)
        _onCancel = New ActivityTypeSection(Element, "OnCancel")
        AddChild(_onCancel)
        _subroutine = New ActivityTypeSection(Element, "Subroutine")
        AddChild(_subroutine)
        _updateTable = New ActivityTypeSection(Element, "UpdateTable")
        AddChild(_updateTable)
        _onSaveAs = New ActivityTypeSection(Element, "OnSaveAs")
        AddChild(_onSaveAs)
        _createItem = New ActivityTypeSection(Element, "CreateItem")
        AddChild(_createItem)
        _postProcessTable = New ActivityTypeSection(Element, "PostProcessTable")
        AddChild(_postProcessTable)
        _createItemReference = New ActivityTypeSection(Element, "CreateItemReference")
        AddChild(_createItemReference)
        _batchCallback = New ActivityTypeSection(Element, "BatchCallback")
        AddChild(_batchCallback)
        ' The base CreateChildren runs only after every activity-type child has been registered.
        MyBase.CreateChildren()
    End Sub

End Class

Partial Public Class SharedActivitiesSection
    Inherits ActivitiesSection

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Friend Sub New()
    End Sub

    Public ReadOnly Property SubRoutine As ActivityTypeSection
        Get
            Return _subroutine
        End Get
    End Property

    Public ReadOnly Property ReadVariable As ActivityTypeSection
        Get
            Return _readVariable
        End Get
    End Property

    Public ReadOnly Property WriteVariable As ActivityTypeSection
        Get
            Return _writeVariable
        End Get
    End Property

    Public Overrides Sub CreateChildren()
        ' Follows the same pattern as the mode set, but with just three types: Subroutine,
        ' ReadVariable and WriteVariable.
        If Element.Parent IsNot Nothing Then Element.Remove()
        _subroutine = New ActivityTypeSection(Element, "Subroutine")
        AddChild(_subroutine)
        _readVariable = New ActivityTypeSection(Element, "ReadVariable")
        AddChild(_readVariable)
        _writeVariable = New ActivityTypeSection(Element, "WriteVariable")
        AddChild(_writeVariable)
        MyBase.CreateChildren()
    End Sub

End Class

Partial Public Class ActivityTypeSection
    Inherits BuiltinProfileSection

    Friend Sub New()
    End Sub

    ''' <summary>
    ''' The section wraps the parent's Activities element rather than an element of its own;
    ''' activityType is what tells its activities apart from those of the sibling sections.
    ''' </summary>
    Friend Sub New(e As XElement, activityType As String)
        MyBase.New(e)
        _activityType = activityType
    End Sub

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return ActivityType
        End Get
    End Property

    Public Overrides ReadOnly Property Id As String
        Get
            ' The Id is cached only once a parent exists. For example, type "OnApply" under a
            ' parent with Id "M1" gives "OnApply@M1". Without a parent, a hash-code string is
            ' returned and nothing is cached, so a parent attached later still produces the
            ' composed Id.
            If _id Is Nothing Then
                If Parent Is Nothing Then Return GetHashCode().ToString()
                _id = ActivityType & "@" & Parent.Id
            End If
            Return _id
        End Get
    End Property

    Public ReadOnly Property ActivityType As String
        Get
            Return _activityType
        End Get
    End Property

    Protected Overrides Sub ParseLegacyData()
        'Activities were originally defined as a direct child of the UserDefinedFeature section, identified by their Type
        Dim be = From e In Element.<cw:Activity> Where e.@Type = _activityType Select e
        ' Only Activity elements whose Type equals this section's type go to the generic legacy
        ' parser, under a label such as "OnApply activities"; the base legacy parsing runs
        ' afterwards.
        ParseLegacyData(Of ActivitySection)(be, $"{_activityType} activities", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides ReadOnly Property ChildrenContainerElement As XElement
        Get
            ' Children live directly in the parent ActivitiesSection's element. This requires a
            ' parent of that type, because the cast fails for any other section type.
            Return DirectCast(Parent, ActivitiesSection).Element
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        ' With no parent, a standalone empty Activities element is made. With a parent, its
        ' element is reused, so an activity type adds no XML node of its own.
        If Parent Is Nothing Then
            Dim e = <cw:Activities/>
            Return e
        Else
            Return DirectCast(Parent, ActivitiesSection).Element
        End If
    End Function

    Public Overrides Function ToString() As String
        ' Under a mode, the label is prefixed with the enclosing mode's display name, for example
        ' "Mode A / OnApply"; anywhere else it is just the type.
        If TypeOf Parent Is ModeActivitiesSection Then
            Return $"{FindParent(Of ModeSection)().DisplayName} / {ActivityType}"
        Else
            Return ActivityType
        End If
    End Function

    Public Overrides Sub AddChild(section As ProfileSection, Optional getParentFeature As Func(Of UserDefinedFeatureSection) = Nothing)
        MyBase.AddChild(section, getParentFeature)
        ' After the base adds the child, the child's Type attribute is set to this section's type,
        ' which is the attribute ParseLegacyData filters on. The child must be an ActivitySection,
        ' or the cast throws.
        CType(section, ActivitySection).Element.@Type = ActivityType
    End Sub

End Class

Partial Public Class VariableRuleSection
    Inherits ClassificationRuleSectionBase

    ''' <summary>
    ''' Creates the rule either from a parent classification and serialized data, as an empty
    ''' section, or around an existing element.
    ''' </summary>
    Public Sub New(parent As ClassificationSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New()
    End Sub

    Public Sub New(element As XElement)
        MyBase.New(element)
    End Sub

    ''' <summary>
    ''' Returns False because the outcome depends on a variable value read from the selection at
    ''' match time, not on the selection's path.
    ''' </summary>
    Public Overrides ReadOnly Property IsStatic As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
        Get
            ' Yields the parameter path of every value source the chosen variable resolves to, or
            ' an empty sequence when no variable is set.
            Dim v = Variable
            If v Is Nothing Then
                Return {}
            Else
                Return From vt In v.ResolveValueSources() Select vt.ParameterPath
            End If
        End Get
    End Property

    <IsProfileSectionReference>
    <Category("Behavior")>
    Public Property Variable As VariableSection
        Get
            ' The variable is held as a profile-section reference and read from the property's
            ' cached typed value.
            Return TypedProperty(Of VariableSection)("Variable").CachedValue
        End Get
        Set
            TypedProperty(Of VariableSection)("Variable").TypedValue = Value
        End Set
    End Property

    <IsEditableProperty>
    <Category("Behavior")>
    Public Property [Operator] As VariableRuleOperator
        Get
            Return TypedProperty(Of VariableRuleOperator)("Operator").CachedValue
        End Get
        Set
            TypedProperty(Of VariableRuleOperator)("Operator").TypedValue = Value
        End Set
    End Property

    <IsEditableProperty>
    <Category("Behavior")>
    Public Property CaseSensitive As Boolean
        Get
            Return TypedProperty(Of Boolean)("CaseSensitive").CachedValue
        End Get
        Set
            TypedProperty(Of Boolean)("CaseSensitive").TypedValue = Value
        End Set
    End Property

    <IsEditableProperty>
    <Category("Behavior")>
    Public Property Value As String
        Get
            Return [Property]("Value").CachedValue
        End Get
        Set
            [Property]("Value").Value = Value
        End Set
    End Property

    Protected Overrides Function CreateElement() As XElement
        ' New rules start with the Equals operator and a fresh Guid Id.
        Dim e = <cw:VariableRule Id=<%= Guid.NewGuid.ToString() %> Operator=<%= VariableRuleOperator.Equals %>/>
        Return e
    End Function

    Public Overrides Function AppliesTo(selection As ISelection) As Boolean
        Dim v = Variable
        If v Is Nothing Then Return False
        ' The selection is asked for the variable's value by the variable section's Id. A missing
        ' value becomes an empty string, so IsEmpty then returns True and Equals matches only an
        ' empty rule value.
        Dim sv = selection.VariableValue(DirectCast(v, XmlElementSectionBase).Id)
        If sv Is Nothing Then sv = ""
        Dim comparer As IComparer
        Dim comparison As StringComparison
        ' CaseSensitive chooses culture-aware comparison with or without regard to case. For
        ' example, with it off, "Part-01" starts with "part"; with it on, it does not.
        If CaseSensitive Then
            comparer = StringComparer.CurrentCulture
            comparison = StringComparison.CurrentCulture
        Else
            comparer = StringComparer.CurrentCultureIgnoreCase
            comparison = StringComparison.CurrentCultureIgnoreCase
        End If
        Dim vv = Value
        Select Case [Operator]
            Case VariableRuleOperator.Contains
                ' Contains is done through IndexOf so that the chosen comparison mode can be
                ' applied.
                Return sv.IndexOf(vv, 0, comparison) >= 0
            Case VariableRuleOperator.EndsWith
                Return sv.EndsWith(vv, comparison)
            Case VariableRuleOperator.StartsWith
                Return sv.StartsWith(vv, comparison)
            Case VariableRuleOperator.Equals
                Return sv.Equals(vv, comparison)
            Case VariableRuleOperator.IsEmpty
                Return String.IsNullOrEmpty(sv)
        End Select
        ' An operator not handled above makes the rule not match.
        Return False
    End Function

    Friend Overloads Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        ' For the Variable property, the candidates are the variables that the enclosing
        ' classification resolves as referenced, with Nothing inserted first as the "no variable"
        ' choice. Every other property uses the base list.
        If prop.PropertyInfo.Name = NameOf(Variable) Then
            Dim classification = FindParent(Of ClassificationSectionBase)()
            Dim vars = classification.ResolveReferencedVariables().ToList()
            vars.Insert(0, Nothing)
            Return vars
        Else
            Return MyBase.GetPotentialValuesFor(prop)
        End If
    End Function

End Class

Partial Public Class DirectoryRuleSection
    Inherits ClassificationRuleSectionBase

    Public Sub New(parent As ClassificationSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New()
    End Sub

    Public Sub New(element As XElement)
        MyBase.New(element)
    End Sub

    Public Overrides ReadOnly Property IsStatic As Boolean
        Get
            ' Returns True because the result depends only on the selection's path.
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
        Get
            Return {}
        End Get
    End Property

    <IsEditableProperty>
    <Category("Behavior")>
    Public Property DirectoryName As String
        Get
            Return [Property]("DirectoryName").CachedValue
        End Get
        Set
            [Property]("DirectoryName").Value = Value
        End Set
    End Property

    Protected Overrides Function CreateElement() As XElement
        Dim e = <cw:DirectoryNameRule Id=<%= Guid.NewGuid.ToString() %>/>
        Return e
    End Function

    Public Overrides Function AppliesTo(selection As ISelection) As Boolean
        Dim referenceDir = DirectoryName
        ' Environment variables such as %TEMP% are expanded only when the configured name contains
        ' a percent sign.
        If referenceDir.Contains("%") Then referenceDir = Environment.ExpandEnvironmentVariables(referenceDir)
        ' The test is a case-insensitive prefix match on the full path, so "C:\Parts" also matches
        ' "C:\PartsOld\a.sldprt".
        Return selection.FullPath.StartsWith(referenceDir, StringComparison.CurrentCultureIgnoreCase)
    End Function

End Class

Partial Public Class InternallySavedComponentRuleSection
    Inherits ClassificationRuleSectionBase

    Public Sub New(parent As ClassificationSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New()
    End Sub

    Public Sub New(element As XElement)
        MyBase.New(element)
    End Sub

    Public Overrides ReadOnly Property IsStatic As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
        Get
            Return {}
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        Dim e = <cw:InternallySavedComponentRule Id=<%= Guid.NewGuid.ToString() %>/>
        Return e
    End Function

    Public Overrides Function AppliesTo(selection As ISelection) As Boolean
        ' The file name and the directory are tested separately: the rule matches only when the
        ' name contains "^" and the directory path contains "VC~~", and both tests are always
        ' evaluated.
        Dim fileName As String = IO.Path.GetFileName(selection.FullPath)
        Dim dirName As String = IO.Path.GetDirectoryName(selection.FullPath)
        Dim result As Boolean = fileName.Contains("^") And dirName.Contains("VC~~")
        ' NotOperator is applied by the classification that combines its rules, not here.
        Return result
    End Function

End Class

End Namespace
