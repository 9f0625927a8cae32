' Builds the activity sections of a mode or of shared profile data. ModeActivitiesSection and
' SharedActivitiesSection each create a fixed list of ActivityTypeSection children in
' CreateChildren, register them with AddChild and then let the base class finish. An
' ActivityTypeSection has no wrapper element of its own and works on its parent's element. All
' activities therefore lie side by side under one Activities element and are told apart only by
' their Type attribute. ParseLegacyData reads back the Activity elements whose Type matches, and
' AddChild stamps that Type on each new activity, which keeps the two in step.
Imports SolbeLia.Library.Common
Imports System.Xml.Linq
Imports System.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Eighteen activity kinds of a mode, each exposed through a read-only property that returns
    ''' the section CreateChildren assigned to its field.
    ''' </summary>
    Public Class ModeActivitiesSection
        Inherits ActivitiesSection

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' Wraps an existing Activities element, which CreateChildren later hands to every child as
        ''' their shared container.
        ''' </summary>
        Friend Sub New(ByVal e As XElement)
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

        ''' <summary>
        ''' The Epdm property names are plural while their Type strings in CreateChildren are
        ''' singular; for example, EpdmHooks reads activities of Type "EpdmHook".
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

        ''' <summary>
        ''' Builds the eighteen children in a fixed order, which is also the order they are
        ''' registered through AddChild, and calls the base implementation only after all of them
        ''' are in place.
        ''' </summary>
        Public Overrides Sub CreateChildren()
            ' XNode.Remove throws on an element that has no parent, hence the check; after this
            ' step the Activities element is detached from whatever XML tree held it.
            If Element.Parent IsNot Nothing Then
                Element.Remove()
            End If
            ' The string is the Type value that ActivityTypeSection.ParseLegacyData matches and
            ' its AddChild writes, so it must be spelled exactly as in the XML.
            _contextMenu = New ActivityTypeSection(
                                                    Element,
                                                    "ContextMenu"
                                                    )
            ' Nothing means that no parent-feature lookup is supplied for this child.
            AddChild(_contextMenu, Nothing)
            _commandLine = New ActivityTypeSection(
                                                    Element,
                                                    "CommandLine"
                                                    )
            AddChild(_commandLine, Nothing)
            _epdmHooks = New ActivityTypeSection(
                                                    Element,
                                                    "EpdmHook"
                                                    )
            AddChild(_epdmHooks, Nothing)
            _epdmCommands = New ActivityTypeSection(
                                                    Element,
                                                    "EpdmCommand"
                                                    )
            AddChild(_epdmCommands, Nothing)
            _epdmTasks = New ActivityTypeSection(
                                                    Element,
                                                    "EpdmTask"
                                                    )
            AddChild(_epdmTasks, Nothing)
            _epdmCardButtons = New ActivityTypeSection(
                                                    Element,
                                                    "EpdmCardButton"
                                                    )
            AddChild(_epdmCardButtons, Nothing)
            _onCommand = New ActivityTypeSection(
                                                    Element,
                                                    "OnCommand"
                                                    )
            AddChild(_onCommand, Nothing)
            _onSelectionChanged = New ActivityTypeSection(
                                                           Element,
                                                           "OnSelectionChanged"
                                                           )
            AddChild(_onSelectionChanged, Nothing)
            _onVariableValueChanged = New ActivityTypeSection(
                                                           Element,
                                                           "OnVariableValueChanged"
                                                           )
            AddChild(_onVariableValueChanged, Nothing)
            _onApply = New ActivityTypeSection(
                                                 Element,
                                                 "OnApply"
                                                 )
            AddChild(_onApply, Nothing)
            _onCancel = New ActivityTypeSection(
                                                 Element,
                                                 "OnCancel"
                                                 )
            AddChild(_onCancel, Nothing)
            _subroutine = New ActivityTypeSection(
                                                    Element,
                                                    "Subroutine"
                                                    )
            AddChild(_subroutine, Nothing)
            _updateTable = New ActivityTypeSection(
                                                    Element,
                                                    "UpdateTable"
                                                    )
            AddChild(_updateTable, Nothing)
            _onSaveAs = New ActivityTypeSection(
                                                 Element,
                                                 "OnSaveAs"
                                                 )
            AddChild(_onSaveAs, Nothing)
            _createItem = New ActivityTypeSection(
                                                   Element,
                                                   "CreateItem"
                                                   )
            AddChild(_createItem, Nothing)
            _postProcessTable = New ActivityTypeSection(
                                                         Element,
                                                         "PostProcessTable"
                                                         )
            AddChild(_postProcessTable, Nothing)
            _createItemReference = New ActivityTypeSection(
                                                   Element,
                                                   "CreateItemReference"
                                                   )
            AddChild(_createItemReference, Nothing)
            _batchCallback = New ActivityTypeSection(
                                                   Element,
                                                   "BatchCallback"
                                                   )
            AddChild(_batchCallback, Nothing)
            ' The base implementation runs last, once every mode activity kind has been
            ' registered.
            MyBase.CreateChildren()
        End Sub

    End Class

    ''' <summary>
    ''' Activity kinds for shared profile data, built the same way as the mode version. Besides
    ''' Subroutine and BatchCallback, which a mode also has, it adds ReadVariable and WriteVariable.
    ''' </summary>
    Public Class SharedActivitiesSection
        Inherits ActivitiesSection

        Friend Sub New(ByVal e As XElement)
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

        Public ReadOnly Property BatchCallback As ActivityTypeSection
            Get
                Return _batchCallback
            End Get
        End Property

        ''' <summary>
        ''' Same detach, build, register and base-call order as the mode version, here over four
        ''' types.
        ''' </summary>
        Public Overrides Sub CreateChildren()
            If Element.Parent IsNot Nothing Then
                Element.Remove()
            End If
            _subroutine = New ActivityTypeSection(
                                                    Element,
                                                    "Subroutine"
                                                    )
            AddChild(_subroutine, Nothing)
            _readVariable = New ActivityTypeSection(
                                                    Element,
                                                    "ReadVariable"
                                                    )
            AddChild(_readVariable, Nothing)
            _writeVariable = New ActivityTypeSection(
                                                    Element,
                                                    "WriteVariable"
                                                    )
            AddChild(_writeVariable, Nothing)
            _batchCallback = New ActivityTypeSection(
                                                    Element,
                                                    "BatchCallback"
                                                    )
            AddChild(_batchCallback, Nothing)
            MyBase.CreateChildren()
        End Sub

    End Class

    ''' <summary>
    ''' One activity kind inside an ActivitiesSection; it owns no element of its own and filters its
    ''' parent's Activity children by their Type attribute.
    ''' </summary>
    Public Class ActivityTypeSection
        Inherits BuiltinProfileSection

        Friend Sub New()

        End Sub

        ''' <summary>
        ''' e is the parent's Activities element, and activityType is the Type value that this
        ''' section both reads and stamps.
        ''' </summary>
        Friend Sub New(
                        ByVal e As XElement,
                        ByVal activityType As String)
            MyBase.New(e)
            _activityType = activityType
        End Sub

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return ActivityType
            End Get
        End Property

        ''' <summary>
        ''' Computed once as Type@ParentId and then cached; for example, OnApply under a parent with
        ''' Id M1 gives "OnApply@M1". A later change to the parent's Id is not reflected.
        ''' </summary>
        Public Overrides ReadOnly Property Id As String
            Get
                If _id Is Nothing Then
                    ' Without a parent the hash code is returned and nothing is cached, so the Id
                    ' becomes fixed only once a parent exists.
                    If Parent Is Nothing Then
                        Return GetHashCode.ToString
                    End If
                    _id = String.Format(
                                    "{0}@{1}",
                                    ActivityType,
                                    Parent.Id
                                    )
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
            ' An Activity element without a Type attribute yields Nothing here, which compares
            ' unequal to any non-empty type string, so that element is skipped.
            Dim es As IEnumerable(Of XElement) = (
                                                        From e As XElement In Element.<cw:Activity>
                                                        Where CBool(e.@Type = _activityType)
                                                        Select e)
            ' The matching elements go to the generic helper with ActivitySection as the child
            ' type and a label such as "OnApply activities".
            ParseLegacyData(Of ActivitySection)(
                                                es,
                                                String.Format("{0} activities",
                                                              _activityType),
                                                Nothing)
            MyBase.ParseLegacyData()
        End Sub

        ''' <summary>
        ''' New activities go straight under the parent's element; the cast requires Parent to be an
        ''' ActivitiesSection.
        ''' </summary>
        Protected Overrides ReadOnly Property ChildrenContainerElement As XElement
            Get
                Return CType(Parent, ActivitiesSection).Element
            End Get
        End Property

        ''' <summary>
        ''' A parentless section gets a new empty Activities element; otherwise it reuses the
        ''' parent's, so no extra XML level is created.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            If Parent Is Nothing Then
                Dim e As XElement = <cw:Activities/>
                Return e
            End If
            Return CType(Parent, ActivitiesSection).Element
        End Function

        Public Overrides Function ToString() As String
            ' Under a mode the text is prefixed with the owning ModeSection's display name, as in
            ' "Cutting / OnApply"; under any other parent it is just the type.
            If TypeOf Parent Is ModeActivitiesSection Then
                Return String.Format(
                    "{0} / {1}",
                    FindParent(Of ModeSection).DisplayName,
                    ActivityType
                    )
            End If
            Return ActivityType
        End Function

        ''' <summary>
        ''' Every section added here must be an ActivitySection, because the cast after the base
        ''' call needs its Element.
        ''' </summary>
        Public Overrides Sub AddChild(
                                      section As ProfileSection,
                                      Optional getParentFeature As Func(Of UserDefinedFeatureSection) = Nothing
                                      )
            MyBase.AddChild(section, getParentFeature)
            ' Writing Type after the base AddChild ties the new activity to this kind, so the
            ' filter in ParseLegacyData matches it.
            CType(section, ActivitySection).Element.@Type = ActivityType
        End Sub

    End Class
End Namespace
