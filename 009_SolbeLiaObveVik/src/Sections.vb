' Models profile sections that are backed by XML elements in the cw profile namespace.
' ModeGroupSection is a user-defined section: it reads and writes its Label through the named
' property store, and it shows the Label as its display name. ModeActivitiesSection and
' SharedActivitiesSection follow one pattern in CreateChildren. They detach their element, build
' one ActivityTypeSection per type name against that element, register each one with AddChild, and
' then call the base CreateChildren. Their read-only properties return the fields that
' CreateChildren fills, so those properties return Nothing until it has run.
Imports System.ComponentModel
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class ModeGroupSection
    Inherits UserDefinedProfileSection

    ''' <summary>
    ''' Passes the parent and the serialized section to the base unchanged.
    ''' </summary>
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' This overload makes the same base call as the ProfileSection one.
    ''' </summary>
    Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Wraps an XElement that already exists. Being Friend, it can be called only from inside the
    ''' assembly.
    ''' </summary>
    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Returning False marks every ModeGroupSection as user-defined, so code that branches on
    ''' IsBuiltinSection never treats a group as built in.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Both the getter and the setter go through the property keyed "Label". If that key changes,
    ''' it must change in both places, or the two will point at different entries.
    ''' </summary>
    <IsEditableProperty()>
    <PropertyCategory("GeneralProperties")>
    Public Property Label As String
        Get
            Return Me.Property("Label").Value
        End Get
        Set(value As String)
            Me.Property("Label").Value = value
        End Set
    End Property

    ''' <summary>
    ''' A Label that is Nothing or empty falls back to the fixed text "(Group)".
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName As String
        Get
            ' Example: a Label of "Assembly" returns "Assembly". A Label of Nothing or "" fails
            ' the test and returns "(Group)". The Label getter is read twice on the first path.
            If Not String.IsNullOrEmpty(Me.Label) Then
                Return Me.Label
            Else
                Return "(Group)"
            End If
        End Get
    End Property

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' The element name resolves through the cw namespace import at the top of the file. Each
        ' call makes a new GUID, so two groups created from scratch get different Id attributes.
        ' The new element has no child elements.
        Dim newElement = <cw:ModeGroup Id=<%= System.Guid.NewGuid.ToString() %>/>

        Return newElement
    End Function

End Class

''' <summary>
''' Holds one activity type section per hook a mode can run. Each type is bound to this section's
''' element under a fixed type name.
''' </summary>
Public Class ModeActivitiesSection
    Inherits ActivitiesSection

    ''' <summary>
    ''' Friend constructors let only code in this assembly create the section, either empty or over
    ''' an existing element.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' This backing field and all the fields after it stay Nothing until CreateChildren assigns
    ''' them. Each getter returns its field directly, with no lazy creation.
    ''' </summary>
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

    ''' <summary>
    ''' The element is first detached from any parent it has, so it no longer sits in that parent's
    ''' XML tree while the type sections are bound to it.
    ''' </summary>
    Public Overrides Sub CreateChildren()
        ' XElement.Remove throws when the element has no parent, so the check makes this step a
        ' no-op for an element that is already detached.
        If Element.Parent IsNot Nothing Then
            Element.Remove()
        End If

        ' The order in which children are added here differs from the order the properties are
        ' declared. The order of these calls is the order of the children.
        _contextMenu = New ActivityTypeSection(Element, "ContextMenu")
        AddChild(_contextMenu, Nothing)

        ' Each later pair of lines repeats this pattern: assign the field first, then pass that
        ' same instance to AddChild. The property and the child list therefore share one object.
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

        ' PostProcessTable is added well after UpdateTable here, even though the two properties
        ' are declared next to each other.
        _postProcessTable = New ActivityTypeSection(Element, "PostProcessTable")
        AddChild(_postProcessTable, Nothing)

        _createItemReference = New ActivityTypeSection(Element, "CreateItemReference")
        AddChild(_createItemReference, Nothing)

        ' BatchCallback is the last type added. Anything the base CreateChildren does runs after
        ' all eighteen sections are registered.
        _batchCallback = New ActivityTypeSection(Element, "BatchCallback")
        AddChild(_batchCallback, Nothing)

        ' The base CreateChildren runs only after all activity type sections have been added.
        MyBase.CreateChildren()
    End Sub

End Class

''' <summary>
''' Holds the activity types shared across the whole profile: subroutines, variable read and write,
''' and batch callbacks.
''' </summary>
Public Class SharedActivitiesSection
    Inherits ActivitiesSection

    ''' <summary>
    ''' Same two Friend constructors as the mode activities section, here in the order element
    ''' first, then empty.
    ''' </summary>
    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Friend Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' These fields are Nothing until CreateChildren runs, as in ModeActivitiesSection. The
    ''' SubRoutine and BatchCallback instances here are separate objects from the mode ones, though
    ''' they bind the same type names "Subroutine" and "BatchCallback".
    ''' </summary>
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

    Private _batchCallback As ActivityTypeSection
    Public ReadOnly Property BatchCallback As ActivityTypeSection
        Get
            Return _batchCallback
        End Get
    End Property

    ''' <summary>
    ''' Same sequence as for mode activities: detach the element, add each type section, then call
    ''' the base last.
    ''' </summary>
    Public Overrides Sub CreateChildren()
        ' The same guard as in ModeActivitiesSection: calling Remove only when a parent exists
        ' avoids the exception for a detached element.
        If Element.Parent IsNot Nothing Then
            Element.Remove()
        End If

        _subroutine = New ActivityTypeSection(Element, "Subroutine")
        AddChild(_subroutine, Nothing)

        ' ReadVariable and WriteVariable exist only in the shared section. ModeActivitiesSection
        ' has no matching types.
        _readVariable = New ActivityTypeSection(Element, "ReadVariable")
        AddChild(_readVariable, Nothing)

        _writeVariable = New ActivityTypeSection(Element, "WriteVariable")
        AddChild(_writeVariable, Nothing)

        _batchCallback = New ActivityTypeSection(Element, "BatchCallback")
        AddChild(_batchCallback, Nothing)

        ' As in the mode section, the base call comes only after all four type sections are
        ' registered, so the base sees the full set of children.
        MyBase.CreateChildren()

    End Sub

End Class
End Namespace
