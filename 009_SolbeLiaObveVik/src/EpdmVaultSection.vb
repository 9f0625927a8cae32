' Represents one vault connection, holding its name, id, auto-login switch and credentials, and
' acts as the parent of four container sections. CreateElement lays out empty Commands, Hooks,
' Tasks and CardButtons elements. CreateChildren wraps those elements as typed child sections
' before the base class creates its own children. The read-only properties then hand out the
' sections captured by CreateChildren, so command, hook and task sections are reached through
' them.
Imports System.Windows
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Partial Public Class EpdmVaultSection
        Inherits ConnectionBaseSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        <IsEditableProperty, PropertyCategory("GeneralProperties")>
        Public Property VaultName As String
            Get
                Return Me.Property("VaultName").Value
            End Get
            Set(value As String)
                Me.Property("VaultName").Value = value
            End Set
        End Property

        <IsEditableProperty, PropertyCategory("GeneralProperties")>
        Public Property VaultId As String
            Get
                Return Me.Property("VaultId").Value
            End Get
            Set(value As String)
                Me.Property("VaultId").Value = value
            End Set
        End Property


        ''' <summary>
        ''' Stored through TypedProperty(Of Boolean), while the user and password are kept as plain
        ''' strings in the same property store.
        ''' </summary>
        <IsEditableProperty, PropertyCategory("GeneralProperties")>
        Public Property AutoLogin As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("AutoLogin").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("AutoLogin").TypedValue = value
            End Set
        End Property

        <IsEditableProperty, PropertyCategory("GeneralProperties")>
        Public Property User As String
            Get
                Return Me.Property("User").Value
            End Get
            Set(value As String)
                Me.Property("User").Value = value
            End Set
        End Property


        <IsEditableProperty, PropertyCategory("GeneralProperties")>
        Public Property Password As String
            Get
                Return Me.Property("Password").Value
            End Get
            Set(value As String)
                Me.Property("Password").Value = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement

            ' Each of the four containers is created empty here because CreateChildren looks them
            ' up by name; the Id is a fresh Guid for each new vault element.
            Dim result = <cw:EpdmVault Id=<%= Guid.NewGuid().ToString() %>>
                             <cw:Commands/>
                             <cw:Hooks/>
                             <cw:Tasks/>
                             <cw:CardButtons/>
                         </cw:EpdmVault>

            Return result
        End Function

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Sub CreateChildren()

            ' The container sections are created before MyBase.CreateChildren runs, and each is
            ' stored in a field so the properties below return that same instance.
            _commands = Me.AddChild(Of EpdmCommandsSection)(Element.<cw:Commands>)
            _hooks = Me.AddChild(Of EpdmHooksSection)(Element.<cw:Hooks>)
            _tasks = Me.AddChild(Of EpdmTasksSection)(Element.<cw:Tasks>)
            _cardButtons = Me.AddChild(Of EpdmCardButtonsSection)(Element.<cw:CardButtons>)

            MyBase.CreateChildren()
        End Sub

        ''' <summary>
        ''' Returns whatever CreateChildren last assigned; the getter does no lookup of its own.
        ''' </summary>
        Public ReadOnly Property Commands As EpdmCommandsSection
            Get
                Return _commands
            End Get
        End Property

        Public ReadOnly Property Hooks As EpdmHooksSection
            Get
                Return _hooks
            End Get
        End Property

        Public ReadOnly Property Tasks As EpdmTasksSection
            Get
                Return _tasks
            End Get
        End Property

        Public ReadOnly Property CardButtons As EpdmCardButtonsSection
            Get
                Return _cardButtons
            End Get
        End Property

    End Class

End Namespace
