' Defines the profile sections for a vault connection and for the user-defined tasks under it,
' each one backed by an XML element in the cw namespace. A new vault element gets a fresh Guid Id
' and four empty container elements. CreateChildren then wraps each container in a typed child
' section and stores it in a field that a read-only accessor returns. Scalar settings are read and
' written by name through Property or TypedProperty. The task container parses legacy task
' definitions into task sections. A task stores its menu flags as child elements that carry a
' FlagId attribute.
Imports System.ComponentModel
Imports SolbeLia.Library.Xml
Imports System.Xml.Linq
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Extensions
Imports SolbeLia.Library.Common
Imports <xmlns:cw="http://www.vendor.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

Partial Public Class EpdmVaultSection
    Inherits ConnectionBaseSection

    Public Sub New(ByVal parent As ConnectionsSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    <Category("GeneralProperties")>
    <IsEditableProperty>
    Public Property VaultName() As String
        Get
            Return Me.Property("VaultName").Value
        End Get
        Set(ByVal Value As String)
            Me.Property("VaultName").Value = Value
        End Set
    End Property
    <IsEditableProperty>
    <Category("GeneralProperties")>
    Public Property VaultId() As String
        Get
            Return Me.Property("VaultId").Value
        End Get
        Set(ByVal Value As String)
            Me.Property("VaultId").Value = Value
        End Set
    End Property
    <IsEditableProperty>
    <Category("GeneralProperties")>
    Public Property AutoLogin() As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("AutoLogin").TypedValue
        End Get
        Set(ByVal Value As Boolean)
            Me.TypedProperty(Of Boolean)("AutoLogin").TypedValue = Value
        End Set
    End Property
    <IsEditableProperty>
    <Category("GeneralProperties")>
    Public Property User() As String
        Get
            Return Me.Property("User").Value
        End Get
        Set(ByVal Value As String)
            Me.Property("User").Value = Value
        End Set
    End Property
    <IsEditableProperty>
    <Category("GeneralProperties")>
    Public Property Password() As String
        Get
            Return Me.Property("Password").Value
        End Get
        Set(ByVal Value As String)
            Me.Property("Password").Value = Value
        End Set
    End Property


    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function CreateElement() As XElement
        ' Guid.NewGuid gives every newly created vault element a distinct Id. The four empty
        ' containers are created here so that CreateChildren finds an element for each child
        ' section it builds.
        Dim result = <cw:EpdmVault Id=<%= Guid.NewGuid.ToString() %>>
                         <cw:Commands/>
                         <cw:Hooks/>
                         <cw:Tasks/>
                         <cw:CardButtons/>
                     </cw:EpdmVault>

        Return result

    End Function

    Public Overrides Sub CreateChildren()
        ' Each lookup selects the direct children of Element that have the given name. Commands,
        ' Hooks, Tasks and CardButtons return Nothing until this method has assigned their fields.
        _commands = Me.AddChild(Of EpdmCommandsSection)(Element.<cw:Commands>)
        _hooks = Me.AddChild(Of EpdmHooksSection)(Element.<cw:Hooks>)
        _tasks = Me.AddChild(Of EpdmTasksSection)(Element.<cw:Tasks>)
        _cardButtons = Me.AddChild(Of EpdmCardButtonsSection)(Element.<cw:CardButtons>)

        MyBase.CreateChildren()
    End Sub

    Public ReadOnly Property Commands() As EpdmCommandsSection
        Get
            Return _commands
        End Get
    End Property
    Public ReadOnly Property Hooks() As EpdmHooksSection
        Get
            Return _hooks
        End Get
    End Property
    Public ReadOnly Property Tasks() As EpdmTasksSection
        Get
            Return _tasks
        End Get
    End Property
    Public ReadOnly Property CardButtons() As EpdmCardButtonsSection
        Get
            Return _cardButtons
        End Get
    End Property

End Class

Public Class EpdmTasksSection
    Inherits BuiltinProfileSection

    Friend Sub New()
        MyBase.New
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub
    Protected Overrides Sub ParseLegacyData()
        ' The element is detached from its parent only when it has one. It keeps its own children,
        ' so the next call can still read its EpdmTaskDefinition elements.
        If Element.Parent IsNot Nothing Then Element.Remove()
        ' Each EpdmTaskDefinition child is parsed as an EpdmTaskSection under the label "EPDM
        ' Tasks", before the base class does its own legacy parsing.
        Me.ParseLegacyData(Of EpdmTaskSection)(Element.<cw:EpdmTaskDefinition>, "EPDM Tasks", Nothing)
        MyBase.ParseLegacyData()

    End Sub

    Protected Overrides Function CreateElement() As XElement
        ' A new task container starts empty. Tasks are added to it later as EpdmTaskDefinition
        ' children.
        Dim e = <cw:Tasks/>
        Return e
    End Function
End Class
Public Class EpdmTaskSection
    Inherits UserDefinedProfileSection

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal parent As EpdmTasksSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    <Category("GeneralProperties")>
    <IsEditableProperty>
    Public Property Name() As String
        Get
            Return Me.Property("Name").Value
        End Get
        Set(ByVal Value As String)
            Me.Property("Name").Value = Value
        End Set
    End Property
    <Category("GeneralProperties")>
    <IsEditableProperty>
    Public Property Description() As String
        Get
            Return Me.Property("Description").Value
        End Get
        Set(ByVal Value As String)
            Me.Property("Description").Value = Value
        End Set
    End Property
    <Category("GeneralProperties")>
    <IsEditableProperty>
    Public Property MenuString() As String
        Get
            Return Me.Property("MenuString").Value
        End Get
        Set(ByVal Value As String)
            Me.Property("MenuString").Value = Value
        End Set
    End Property
    <IsEditableProperty>
    <Category("GeneralProperties")>
    Public Property StatusBarHelp() As String
        Get
            Return Me.Property("StatusBarHelp").Value
        End Get
        Set(ByVal Value As String)
            Me.Property("StatusBarHelp").Value = Value
        End Set
    End Property
    <IsEditableProperty>
    <Category("GeneralProperties")>
    Public Property HasMenuCommand() As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("HasMenuCommand").TypedValue
        End Get
        Set(ByVal Value As Boolean)
            Me.TypedProperty(Of Boolean)("HasMenuCommand").TypedValue = Value
        End Set
    End Property
    <Category("GeneralProperties")>
    <IsEditableProperty>
    Public Property RunSynchronously() As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("RunSynchronously").TypedValue
        End Get
        Set(ByVal Value As Boolean)
            Me.TypedProperty(Of Boolean)("RunSynchronously").TypedValue = Value
        End Set
    End Property

    <Category("GeneralProperties")>
    <IsActivityReference("EpdmTask")>
    Public Property LaunchActivity() As ActivitySection
        Get
            Return Me.TypedProperty(Of ActivitySection)("LaunchActivity").TypedValue
        End Get
        Set(ByVal Value As ActivitySection)
            Me.TypedProperty(Of ActivitySection)("LaunchActivity").TypedValue = Value
        End Set
    End Property
    <Category("GeneralProperties")>
    <IsActivityReference("EpdmTask")>
    Public Property RunActivity() As ActivitySection
        Get
            Return Me.TypedProperty(Of ActivitySection)("RunActivity").TypedValue
        End Get
        Set(ByVal Value As ActivitySection)
            Me.TypedProperty(Of ActivitySection)("RunActivity").TypedValue = Value
        End Set
    End Property
    Public Property MenuFlags() As IEnumerable(Of Integer)
        Get
            ' A new list is built on every read, so changing the returned list does not change the
            ' XML; assign through the setter instead.
            Dim result = New List(Of Integer)
            For Each e In Element.<cw:MenuFlags>.<cw:EpdmMenuFlag>
                Dim flagId As Integer
                ' A flag whose FlagId is missing or not an integer is skipped silently. For
                ' example, FlagId values "4", "x" and "12" give the list {4, 12}.
                If Integer.TryParse(e.@FlagId, flagId) Then
                    result.Add(flagId)
                End If
            Next

            Return result
        End Get

        Set(value As IEnumerable(Of Integer))
            ' Old flags are removed from every MenuFlags child, but new flags are written only
            ' into the first one. A non-empty value therefore needs a MenuFlags element to exist,
            ' which CreateElement provides; otherwise First throws. Assigning an empty sequence
            ' just clears the flags.
            Dim fs = Element.<cw:MenuFlags>
            fs.Elements.Remove()

            For Each i In value
                fs.First.Add(<cw:EpdmMenuFlag FlagId=<%= i %>/>)
            Next
        End Set
    End Property

    Protected Overrides Function CreateElement() As XElement
        ' Each new task definition gets a fresh Guid Id and an empty MenuFlags container for the
        ' MenuFlags setter to write into.
        Dim e = <cw:EpdmTaskDefinition Id=<%= Guid.NewGuid.ToString() %>>
                    <cw:MenuFlags/>
                </cw:EpdmTaskDefinition>
        Return e
    End Function

End Class

End Namespace
