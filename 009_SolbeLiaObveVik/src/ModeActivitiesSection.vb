' Models a profile's activity containers as sections built over one XML element.
' ModeActivitiesSection and SharedActivitiesSection detach their element from any parent when
' building children. They then create one ActivityTypeSection per activity type, all wrapping that
' same element. An ActivityTypeSection has no element of its own: it reads and adds cw:Activity
' children of its parent's element and tells its activities apart by their Type attribute. It
' filters on that attribute when parsing and stamps it on every child it adds. The typed
' properties stay Nothing until CreateChildren has run.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' Activity container holding eighteen typed activity sections, one per activity type, each
''' assigned only in CreateChildren.
''' </summary>
Public Class ModeActivitiesSection : Inherits ActivitiesSection

    Friend Sub New()
        MyBase.New()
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

    ''' <summary>
    ''' The Type value behind this section is spelled "Subroutine", not "SubRoutine".
    ''' </summary>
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

    ''' <summary>
    ''' The property name is plural, but the stored Type value is the singular "EpdmHook"; the other
    ''' Epdm sections follow the same pattern.
    ''' </summary>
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
        ' The element is detached from its current parent before the typed sections are built; the
        ' element itself is kept and shared by all of them.
        If Element.Parent IsNot Nothing Then
            Element.Remove()
        End If

        ' Every section below gets this same Element, not a child node; the string is the Type
        ' value its activities carry, so an activity with Type="OnApply" belongs to the OnApply
        ' section. The order of the AddChild calls sets the child order, which differs from the
        ' order of the properties.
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

        ' Base child creation runs last, after all eighteen typed sections have been added.
        MyBase.CreateChildren()
    End Sub

    Private _updateTable As ActivityTypeSection
    Private _postProcessTable As ActivityTypeSection
    Private _onCommand As ActivityTypeSection
    Private _onSelectionChanged As ActivityTypeSection
    Private _onVariableValueChanged As ActivityTypeSection
    Private _onApply As ActivityTypeSection
    Private _onCancel As ActivityTypeSection
    Private _subroutine As ActivityTypeSection
    Private _createItem As ActivityTypeSection
    Private _createItemReference As ActivityTypeSection
    Private _onSaveAs As ActivityTypeSection
    Private _contextMenu As ActivityTypeSection
    Private _commandLine As ActivityTypeSection
    Private _epdmHooks As ActivityTypeSection
    Private _epdmCardButtons As ActivityTypeSection
    Private _epdmCommands As ActivityTypeSection
    Private _batchCallback As ActivityTypeSection
    Private _epdmTasks As ActivityTypeSection
End Class


''' <summary>
''' Same pattern as ModeActivitiesSection, with four activity types; ToString on these children
''' returns just the type name.
''' </summary>
Public Class SharedActivitiesSection : Inherits ActivitiesSection
    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Friend Sub New()
        MyBase.New()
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

    Public ReadOnly Property BatchCallback As ActivityTypeSection
        Get
            Return _batchCallback
        End Get
    End Property

    Public Overrides Sub CreateChildren()
        ' The element is detached the same way as in ModeActivitiesSection before its four
        ' sections are built over it.
        If Element.Parent IsNot Nothing Then
            Element.Remove()
        End If

        _subroutine = New ActivityTypeSection(Element, "Subroutine")
        AddChild(_subroutine)
        _readVariable = New ActivityTypeSection(Element, "ReadVariable")
        AddChild(_readVariable)
        _writeVariable = New ActivityTypeSection(Element, "WriteVariable")
        AddChild(_writeVariable)
        _batchCallback = New ActivityTypeSection(Element, "BatchCallback")
        AddChild(_batchCallback)
        MyBase.CreateChildren()
    End Sub

    Private _subroutine As ActivityTypeSection
    Private _readVariable As ActivityTypeSection
    Private _writeVariable As ActivityTypeSection
    Private _batchCallback As ActivityTypeSection
End Class

''' <summary>
''' A filtered view of the parent's element, identified by an activity type string rather than by an
''' XML node of its own.
''' </summary>
Public Class ActivityTypeSection : Inherits BuiltinProfileSection
    ''' <summary>
    ''' Leaves ActivityType as Nothing and binds no element.
    ''' </summary>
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

    Public Overrides ReadOnly Property Id As String
        Get
            If _id Is Nothing Then

                ' Without a parent the hash code is returned and not cached, so once a parent is
                ' set the next call builds the composite id.
                If Parent Is Nothing Then
                    Return GetHashCode().ToString
                Else
                    ' For example, type "OnApply" under a parent whose Id is "P" gives
                    ' "OnApply@P". The value is cached from then on, so later changes to the
                    ' parent's Id are not reflected.
                    _id = $"{ActivityType}@{Parent.Id}"
                End If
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
        ' Only cw:Activity elements whose Type attribute equals this section's type are taken,
        ' since all types share the one element.
        Dim xs = Me.Element.<cw:Activity>.Where(Function(e) e.@Type = _activityType).Select(Function(e) e)

        ' The label includes the type, for example "OnApply activities".
        ParseLegacyData(Of ActivitySection)(xs, $"{_activityType} activities")

        MyBase.ParseLegacyData()
    End Sub


    Protected Overrides ReadOnly Property ChildrenContainerElement As XElement
        Get
            ' Child activities are placed directly in the parent's element, so a parent that is
            ' not an ActivitiesSection makes the cast throw.
            Return CType(Parent, ActivitiesSection).Element
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        ' Only a parentless section gets a new empty cw:Activities element; otherwise it reuses
        ' the parent's element.
        If Parent Is Nothing Then
            Dim e = <cw:Activities/>
            Return e
        Else
            Return CType(Parent, ActivitiesSection).Element
        End If
    End Function

    Public Overrides Function ToString() As String
        ' Under a mode's activities the string is prefixed with the enclosing ModeSection's
        ' display name, for example "Mode / OnApply".
        If TypeOf Parent Is ModeActivitiesSection Then
            Return $"{FindParent(Of ModeSection).DisplayName} / {ActivityType}"
        Else
            Return ActivityType
        End If
    End Function

    Public Overrides Sub AddChild(section As ProfileSection, Optional getParentFeature As Func(Of UserDefinedFeatureSection) = Nothing)
        MyBase.AddChild(section, getParentFeature)

        ' Type is set after the base AddChild and overwrites any Type the activity already had.
        ' The section must be an ActivitySection, or the cast throws InvalidCastException.
        CType(section, ActivitySection).Element.@Type = ActivityType
    End Sub


    Private _activityType As String
End Class
End Namespace
