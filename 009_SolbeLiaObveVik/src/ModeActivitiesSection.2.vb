' Models one mode's activities as a node over a single XML element, with a separate typed section
' for each kind of activity. Construction only wraps the element. The typed sections appear when
' CreateChildren runs: it detaches the element from any parent, builds eighteen
' ActivityTypeSection objects over that same element, registers each through AddChild, and then
' lets the base class add its own children. The read-only properties hand back the fields filled
' in by that call, so a second call replaces every section with a new instance.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
    Partial Public Class ModeActivitiesSection
        Inherits ActivitiesSection


#Region "Constructors"

        ''' <summary>
        ''' Parameterless form for use within the assembly; only the implicit base constructor runs
        ''' and no element is supplied here.
        ''' </summary>
        Friend Sub New()
        End Sub

        ''' <summary>
        ''' Wraps an existing element by handing it to the base constructor; no typed sections exist
        ''' until CreateChildren is called.
        ''' </summary>
        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' This and the other activity properties stay Nothing until CreateChildren has run.
        ''' </summary>
        Public ReadOnly Property UpdateTable As ActivityTypeSection
            Get
                Return _updateTable
            End Get
        End Property

        ''' <summary>
        ''' Returns the field set from the section built with Type "PostProcessTable", so it
        ''' reflects the most recent CreateChildren call.
        ''' </summary>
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
        ''' The backing field is _subroutine and the Type string is "Subroutine", with a lowercase r
        ''' unlike this property name, so anything matching by Type must use that spelling.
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

        Public ReadOnly Property EpdmHooks As ActivityTypeSection
            Get
                Return _epdmHooks
            End Get
        End Property

        ''' <summary>
        ''' Returns the section filtered on the singular Type "EpdmCardButton"; EpdmCommands and
        ''' EpdmTasks likewise map to "EpdmCommand" and "EpdmTask".
        ''' </summary>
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

        ''' <summary>
        ''' This section is created last in CreateChildren, right before the base children are
        ''' added.
        ''' </summary>
        Public ReadOnly Property BatchCallback As ActivityTypeSection
            Get
                Return _batchCallback
            End Get
        End Property

#End Region

#Region "Functions"

        ''' <summary>
        ''' Detaches the element from its current parent if it has one. The typed children are then
        ''' built over that same element.
        ''' </summary>
        Public Overrides Sub CreateChildren()
            ' XElement.Remove throws InvalidOperationException when the element has no parent, so
            ' this check lets a newly created or already detached element pass through unchanged.
            If Element.Parent IsNot Nothing Then
                ' After removal the element is a standalone root, and every typed section below is
                ' built over this detached element.
                Element.Remove()
            End If
            ' All activity types share this one element. Each child picks out its own activities
            ' by the Type string given here. These strings must match the Type values in stored
            ' XML, for example "EpdmHook" for EpdmHooks.
            _contextMenu = New ActivityTypeSection(Element, "ContextMenu")
            ' Each section is registered right after it is built, with Nothing as the second
            ' argument. Registration follows the order of these lines, not the order of the
            ' properties above: ContextMenu comes first here, while UpdateTable comes thirteenth.
            AddChild(_contextMenu, Nothing)
            _commandLine = New ActivityTypeSection(Element, "CommandLine")
            AddChild(_commandLine, Nothing)
            _epdmHooks = New ActivityTypeSection(Element, "EpdmHook")
            AddChild(_epdmHooks, Nothing)
            _epdmCommands = New ActivityTypeSection(Element, "EpdmCommand")
            AddChild(_epdmCommands, Nothing)
            _epdmTasks = New ActivityTypeSection(Element, "EpdmTask")
            AddChild(_epdmTasks, Nothing)
            _epdmCardButtons = New ActivityTypeSection(Element, "EpdmCardButton")
            AddChild(_epdmCardButtons, Nothing)
            _onCommand = New ActivityTypeSection(Element, "OnCommand")
            AddChild(_onCommand, Nothing)
            _onSelectionChanged = New ActivityTypeSection(Element, "OnSelectionChanged")
            AddChild(_onSelectionChanged, Nothing)
            _onVariableValueChanged = New ActivityTypeSection(Element, "OnVariableValueChanged")
            AddChild(_onVariableValueChanged, Nothing)
            _onApply = New ActivityTypeSection(Element, "OnApply")
            AddChild(_onApply, Nothing)
            _onCancel = New ActivityTypeSection(Element, "OnCancel")
            AddChild(_onCancel, Nothing)
            _subroutine = New ActivityTypeSection(Element, "Subroutine")
            AddChild(_subroutine, Nothing)
            _updateTable = New ActivityTypeSection(Element, "UpdateTable")
            AddChild(_updateTable, Nothing)
            _onSaveAs = New ActivityTypeSection(Element, "OnSaveAs")
            AddChild(_onSaveAs, Nothing)
            _createItem = New ActivityTypeSection(Element, "CreateItem")
            AddChild(_createItem, Nothing)
            _postProcessTable = New ActivityTypeSection(Element, "PostProcessTable")
            AddChild(_postProcessTable, Nothing)
            _createItemReference = New ActivityTypeSection(Element, "CreateItemReference")
            AddChild(_createItemReference, Nothing)
            _batchCallback = New ActivityTypeSection(Element, "BatchCallback")
            ' A new activity type needs its own field, property and a build-and-register pair
            ' placed before the base call, with a Type string unique among these eighteen.
            AddChild(_batchCallback, Nothing)
            ' The base children are created only after every typed activity section exists.
            MyBase.CreateChildren()
        End Sub

#End Region

    End Class
End Namespace
