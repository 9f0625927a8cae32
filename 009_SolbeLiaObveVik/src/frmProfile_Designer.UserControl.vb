' Defines profile sections that sit on the profile XML: an abstract validation section whose child
' element holds its validation type, two activity containers that split one Activities element
' into views by activity type, and a rule that tests a selection's variable value against text.
' ModeActivitiesSection and SharedActivitiesSection each build a fixed set of ActivityTypeSection
' children on one shared element. All activity children of every type are stored in that same
' element and told apart only by their Type attribute, which AddChild writes and ParseLegacyData
' filters on. Two expression converters map "var" and "varname" references to a
' VariableSectionPart.
Imports System.ComponentModel
Imports System.Net.Http
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Settings
Imports SolbeLia.Library.UsageRecorder
Imports SolbeLia.Library.Xml
Imports SolbeLia.NumberGenerator
Imports SolbeLia.NumberGenerator.Validator
Imports SolbeLia.ObveVik.Legacy.Settings
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Abstract base for validation sections; the section's first child element describes the
    ''' validation type, and both Type and DisplayName work through the parsed copy kept in
    ''' _validationType.
    ''' </summary>
    Public MustInherit Class ValidationBaseSection
        Inherits UserDefinedProfileSection

        Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Stays Nothing until CreateChildren runs, so DisplayName needs children to have been
        ''' created first.
        ''' </summary>
        Private _validationType As VariableValidationType

        Public Overrides Sub CreateChildren()
            MyBase.CreateChildren()
            ' Elements.First throws when the element has no child, so a validation section's
            ' element must already contain its validation type element before children are
            ' created.
            _validationType = VariableValidationType.Parse(Me, Element.Elements.First())
        End Sub

        ''' <summary>
        ''' Level is an auto-property held in memory; unlike Type, nothing here writes it into
        ''' Element.
        ''' </summary>
        <Category("General")>
        Public Property Level As ValidationLevel = ValidationLevel.Information

        <Category("Validation Type")>
        Public Property Type As VariableValidationType
            Get
                Return _validationType
            End Get
            Set(value As VariableValidationType)
                ' Every child element is removed, not only the old type, so afterwards the element
                ' holds exactly the new type's element; the field is updated last to mirror it.
                Element.Elements.Remove()
                Element.Add(value.Element)
                _validationType = value
            End Set
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return _validationType.DisplayName
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Turns expression references with the "var" prefix into variable parts, using the lookup
    ''' passed in to find the VariableSection for a key.
    ''' </summary>
    Public Class VariableReferenceConverter
        Inherits ExpressionPartConverter(Of VariableSection)

        Sub New(getObject As Func(Of String, VariableSection))
            MyBase.New("var", getObject)
        End Sub

        Protected Overrides Function CreatePart(o As VariableSection) As ExpressionPart
            Return New VariableSectionPart(o)
        End Function
    End Class

    ''' <summary>
    ''' Same as VariableReferenceConverter except for the "varname" prefix and whatever lookup the
    ''' caller supplies; both produce the same part type.
    ''' </summary>
    Public Class VariableNameReferenceConverter
        Inherits ExpressionPartConverter(Of VariableSection)

        Sub New(getObject As Func(Of String, VariableSection))
            MyBase.New("varname", getObject)
        End Sub

        Protected Overrides Function CreatePart(o As VariableSection) As ExpressionPart
            Return New VariableSectionPart(o)
        End Function
    End Class

    Public Class VariableSectionPart
        Inherits ProfileSectionPart

        Public Sub New(section As VariableSection)
            MyBase.New(section)
        End Sub
    End Class


    ''' <summary>
    ''' Activity container for a mode, exposing one ActivityTypeSection per supported activity type,
    ''' all backed by this section's single element.
    ''' </summary>
    Public Class ModeActivitiesSection
        Inherits ActivitiesSection

        Friend Sub New()
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Private _updateTable As ActivityTypeSection

        Public ReadOnly Property UpdateTable As ActivityTypeSection
            Get
                Return _updateTable
            End Get
        End Property

        Private _postProcessTable As ActivityTypeSection

        Public ReadOnly Property PostProcessTable As ActivityTypeSection
            Get
                Return _postProcessTable
            End Get
        End Property

        Private _onCommand As ActivityTypeSection
        Public ReadOnly Property OnCommand As ActivityTypeSection
            Get
                Return _onCommand
            End Get
        End Property

        Private _onSelectionChanged As ActivityTypeSection
        Public ReadOnly Property OnSelectionChanged As ActivityTypeSection
            Get
                Return _onSelectionChanged
            End Get
        End Property

        Private _onVariableValueChanged As ActivityTypeSection
        Public ReadOnly Property OnVariableValueChanged As ActivityTypeSection
            Get
                Return _onVariableValueChanged
            End Get
        End Property

        Private _onApply As ActivityTypeSection
        Public ReadOnly Property OnApply As ActivityTypeSection
            Get
                Return _onApply
            End Get
        End Property

        Private _onCancel As ActivityTypeSection
        Public ReadOnly Property OnCancel As ActivityTypeSection
            Get
                Return _onCancel
            End Get
        End Property

        Private _subroutine As ActivityTypeSection
        Public ReadOnly Property SubRoutine As ActivityTypeSection
            Get
                Return _subroutine
            End Get
        End Property

        Private _onSaveAs As ActivityTypeSection
        Public ReadOnly Property OnSaveAs As ActivityTypeSection
            Get
                Return _onSaveAs
            End Get
        End Property

        Private _contextMenu As ActivityTypeSection
        Public ReadOnly Property ContextMenu As ActivityTypeSection
            Get
                Return _contextMenu
            End Get
        End Property

        Private _commandLine As ActivityTypeSection
        Public ReadOnly Property CommandLine As ActivityTypeSection
            Get
                Return _commandLine
            End Get
        End Property

        Private _epdmHooks As ActivityTypeSection
        Public ReadOnly Property EpdmHooks As ActivityTypeSection
            Get
                Return _epdmHooks
            End Get
        End Property

        Private _epdmCardButtons As ActivityTypeSection
        Public ReadOnly Property EpdmCardButtons As ActivityTypeSection
            Get
                Return _epdmCardButtons
            End Get
        End Property

        Private _epdmCommands As ActivityTypeSection
        Public ReadOnly Property EpdmCommands As ActivityTypeSection
            Get
                Return _epdmCommands
            End Get
        End Property

        Private _epdmTasks As ActivityTypeSection
        Public ReadOnly Property EpdmTasks As ActivityTypeSection
            Get
                Return _epdmTasks
            End Get
        End Property

        Private _createItem As ActivityTypeSection
        Public ReadOnly Property CreateItem As ActivityTypeSection
            Get
                Return _createItem
            End Get
        End Property

        Private _createItemReference As ActivityTypeSection
        Public ReadOnly Property CreateItemReference As ActivityTypeSection
            Get
                Return _createItemReference
            End Get
        End Property

        Private _batchCallback As ActivityTypeSection
        Public ReadOnly Property BatchCallback As ActivityTypeSection
            Get
                Return _batchCallback
            End Get
        End Property

        Public Overrides Sub CreateChildren()

            ' Any parent link is cut first, so the element that every activity-type child shares
            ' stands alone instead of staying inside a surrounding tree.
            If Element.Parent IsNot Nothing Then
                Element.Remove()
            End If

            ' The string passed in becomes the stored Type value; entries built with NameOf take
            ' the property name, so renaming such a property changes which activity elements it
            ' matches, while literals such as "EpdmHook" and "Subroutine" differ from their
            ' property names and must stay as written.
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
            _onCommand = New ActivityTypeSection(Element, NameOf(OnCommand))
            AddChild(_onCommand)
            _onSelectionChanged = New ActivityTypeSection(Element, NameOf(OnSelectionChanged))
            AddChild(_onSelectionChanged)
            _onVariableValueChanged = New ActivityTypeSection(Element, NameOf(OnVariableValueChanged))
            AddChild(_onVariableValueChanged)
            _onApply = New ActivityTypeSection(Element, NameOf(OnApply))
            AddChild(_onApply)
            _onCancel = New ActivityTypeSection(Element, NameOf(OnCancel))
            AddChild(_onCancel)
            _subroutine = New ActivityTypeSection(Element, "Subroutine")
            AddChild(_subroutine)
            _updateTable = New ActivityTypeSection(Element, NameOf(UpdateTable))
            AddChild(_updateTable)
            _onSaveAs = New ActivityTypeSection(Element, NameOf(OnSaveAs))
            AddChild(_onSaveAs)
            _createItem = New ActivityTypeSection(Element, NameOf(CreateItem))
            AddChild(_createItem)
            _postProcessTable = New ActivityTypeSection(Element, NameOf(PostProcessTable))
            AddChild(_postProcessTable)
            _createItemReference = New ActivityTypeSection(Element, NameOf(CreateItemReference))
            AddChild(_createItemReference)
            _batchCallback = New ActivityTypeSection(Element, NameOf(BatchCallback))
            AddChild(_batchCallback)

            MyBase.CreateChildren()

        End Sub
    End Class

    ''' <summary>
    ''' Shared counterpart of ModeActivitiesSection with only the Subroutine, ReadVariable and
    ''' WriteVariable activity types.
    ''' </summary>
    Public Class SharedActivitiesSection
        Inherits ActivitiesSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub

        Private _subroutine As ActivityTypeSection
        Public ReadOnly Property SubRoutine As ActivityTypeSection
            Get
                Return _subroutine
            End Get
        End Property

        Private _readVariable As ActivityTypeSection
        Public ReadOnly Property ReadVariable As ActivityTypeSection
            Get
                Return _readVariable
            End Get
        End Property
        Private _writeVariable As ActivityTypeSection
        Public ReadOnly Property WriteVariable As ActivityTypeSection
            Get
                Return _writeVariable
            End Get
        End Property

        Public Overrides Sub CreateChildren()
            ' Same detaching step as in ModeActivitiesSection before the three typed children are
            ' built on the shared element.
            If Element.Parent IsNot Nothing Then
                Element.Remove()
            End If

            _subroutine = New ActivityTypeSection(Element, "Subroutine")
            AddChild(_subroutine)
            _readVariable = New ActivityTypeSection(Element, NameOf(ReadVariable))
            AddChild(_readVariable)
            _writeVariable = New ActivityTypeSection(Element, NameOf(WriteVariable))
            AddChild(_writeVariable)

            MyBase.CreateChildren()
        End Sub
    End Class

    ''' <summary>
    ''' View of a single activity type inside an ActivitiesSection; it owns no element of its own
    ''' and reads and writes its activities through the parent's element, told apart by their Type
    ''' attribute.
    ''' </summary>
    Public Class ActivityTypeSection
        Inherits BuiltinProfileSection

        Friend Sub New()
        End Sub

        Friend Sub New(e As XElement, activityType As String)
            MyBase.New(e)
            _activityType = activityType
        End Sub

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return ActivityType
            End Get
        End Property


        ''' <summary>
        ''' With type "OnApply" and a parent whose Id is "m1", the Id is "OnApply@m1" and is cached
        ''' after the first read. With no parent the hash code is returned each time without
        ''' caching, so an Id read before attachment differs from the one read afterwards.
        ''' </summary>
        Public Overrides ReadOnly Property Id As String
            Get
                If _id Is Nothing Then
                    If Me.Parent Is Nothing Then Return GetHashCode().ToString()

                    _id = ActivityType & "@" & Parent.Id
                End If
                Return _id
            End Get
        End Property

        ReadOnly Property ActivityType As String
            Get
                Return _activityType
            End Get
        End Property

        Private _activityType As String

        Protected Overrides Sub ParseLegacyData()

            ' Only cw:Activity elements whose Type attribute equals this section's type are taken,
            ' so the sibling sections sharing the element each pick out their own activities; an
            ' element with Type="OnApply" goes only to the OnApply section.
            Dim activityE = Element.<cw:Activity>.Where(Function(e) e.@Type = _activityType).
                Select(Function(e) e)

            ' The label reads, for example, "OnApply activities".
            ParseLegacyData(Of ActivitySection)(activityE, $"{_activityType} activities", Nothing)

            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides ReadOnly Property ChildrenContainerElement As XElement
            Get
                ' Children are placed in the parent's element, the same one used by every sibling
                ' activity type; the parent must be an ActivitiesSection or the cast throws.
                Return CType(Parent, ActivitiesSection).Element
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' An unattached section gets a fresh empty Activities element; an attached one reuses
            ' its parent's element rather than creating a new one.
            If Parent Is Nothing Then
                Dim e = <cw:Activities/>
                Return e
            Else
                Return CType(Parent, ActivitiesSection).Element
            End If

        End Function

        Public Overrides Function ToString() As String
            ' Under a mode the text is, for example, "Default / OnApply", using the display name
            ' of the nearest ModeSection ancestor; shared activity types show just the type.
            If TypeOf Parent Is ModeActivitiesSection Then
                Return $"{FindParent(Of ModeSection).DisplayName} / {ActivityType}"
            End If

            Return ActivityType

        End Function

        ''' <summary>
        ''' The Type attribute is stamped after the base add so the ParseLegacyData filter finds
        ''' this child again; the section must be an ActivitySection, otherwise CType throws
        ''' InvalidCastException.
        ''' </summary>
        Public Overrides Sub AddChild(section As ProfileSection, Optional getParentFeature As System.Func(Of UserDefinedFeatureSection) = Nothing)
            MyBase.AddChild(section, getParentFeature)
            CType(section, ActivitySection).Element.@Type = ActivityType
        End Sub

    End Class

    Partial Public Class VariableRuleSection
        Inherits ClassificationRuleSectionBase

        Sub New(parent As ClassificationSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)

        End Sub

        Sub New()
        End Sub

        Sub New(element As XElement)
            MyBase.New(element)
        End Sub

        Public Overrides ReadOnly Property IsStatic As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Empty when no variable is chosen; otherwise the parameter path of each value source the
        ''' variable resolves to.
        ''' </summary>
        Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
            Get
                Dim ruleVariable = Me.Variable
                If ruleVariable Is Nothing Then
                    Return {}
                End If

                Return ruleVariable.ResolveValueSources().Select(Function(vt) vt.ParameterPath)
            End Get
        End Property


        <Category("Behavior"), IsProfileSectionReference>
        Public Property Variable As VariableSection
            Get
                ' Reads the cached value of the named typed property, while the setter assigns its
                ' TypedValue; Operator and CaseSensitive follow the same pattern.
                Return TypedProperty(Of VariableSection)("Variable").CachedValue
            End Get
            Set(value As VariableSection)
                TypedProperty(Of VariableSection)("Variable").TypedValue = value
            End Set
        End Property

        <Category("Behavior"), IsEditableProperty>
        Public Property [Operator] As VariableRuleOperator
            Get
                Return TypedProperty(Of VariableRuleOperator)("Operator").CachedValue
            End Get
            Set(value As VariableRuleOperator)
                TypedProperty(Of VariableRuleOperator)("Operator").TypedValue = value
            End Set
        End Property

        <IsEditableProperty, Category("Behavior")>
        Public Property CaseSensitive As Boolean
            Get
                Return TypedProperty(Of Boolean)("CaseSensitive").CachedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("CaseSensitive").TypedValue = value
            End Set
        End Property

        <IsEditableProperty, Category("Behavior")>
        Public Property Value As String
            Get
                ' Value goes through the untyped property accessor as plain text and may be
                ' Nothing, which AppliesTo treats as empty.
                Return [Property]("Value").CachedValue
            End Get
            Set(newValue As String)
                [Property]("Value").Value = newValue
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' A new rule gets a fresh GUID as Id and Equals as its operator.
            Dim rule = <cw:VariableRule Id=<%= Guid.NewGuid.ToString %> Operator=<%= VariableRuleOperator.Equals %>/>
            Return rule
        End Function

        Public Overrides Function AppliesTo(selection As ISelection) As Boolean
            ' A missing selection is logged as a warning and never matches.
            If selection Is Nothing Then
                Using New TraceCategory
                    Trace.TraceWarning("Cannot evaluate rule. Selection is null.")
                End Using
                Return False
            End If

            Dim ruleVariable = Me.Variable
            ' Without a variable the rule matches nothing, for every operator including IsEmpty.
            If ruleVariable Is Nothing Then Return False

            ' The value is looked up by the variable's Id; a missing value becomes empty text, so
            ' missing and empty values compare alike.
            Dim varValue = selection.VariableValue(ruleVariable.Id)
            If varValue Is Nothing Then varValue = String.Empty

            Dim comparer As System.Collections.IComparer
            Dim comparison As StringComparison
            ' All comparisons use the current culture; CaseSensitive only chooses between exact
            ' and ignore-case matching.
            If CaseSensitive Then
                comparer = StringComparer.CurrentCulture
                comparison = StringComparison.CurrentCulture
            Else
                comparer = StringComparer.CurrentCultureIgnoreCase
                comparison = StringComparison.CurrentCultureIgnoreCase
            End If

            ' A rule value that was never set is treated as empty text, like a missing variable
            ' value.
            Dim ruleValue = If(Me.Value, String.Empty)
            ' With variable value "Steel-304" and rule value "steel" ignoring case, Contains and
            ' StartsWith are true and Equals is false; with CaseSensitive set, StartsWith is
            ' false. An empty rule value makes Contains, StartsWith and EndsWith true for any
            ' variable value.
            Select Case Me.Operator
                Case VariableRuleOperator.Contains
                    Return varValue.IndexOf(ruleValue, 0, comparison) >= 0
                Case VariableRuleOperator.EndsWith
                    Return varValue.EndsWith(ruleValue, comparison)
                Case VariableRuleOperator.StartsWith
                    Return varValue.StartsWith(ruleValue, comparison)
                Case VariableRuleOperator.Equals
                    Return varValue.Equals(ruleValue, comparison)
                ' IsEmpty ignores the rule value and is true when the variable value is missing or
                ' "".
                Case VariableRuleOperator.IsEmpty
                    Return String.IsNullOrEmpty(varValue)
                ' Any other operator value never matches.
                Case Else
                    Return False
            End Select
        End Function

        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            ' For the Variable property the choices are the variables referenced by the nearest
            ' ClassificationSectionBase ancestor, with Nothing inserted first as the option for no
            ' variable; other properties get the base choices.
            If prop.PropertyInfo.Name = NameOf(Variable) Then
                Dim classification = FindParent(Of ClassificationSectionBase)()
                Dim variables = classification.ResolveReferencedVariables.ToList()
                variables.Insert(0, Nothing)
                Return variables
            End If

            Return MyBase.GetPotentialValuesFor(prop)
        End Function
    End Class
End Namespace
