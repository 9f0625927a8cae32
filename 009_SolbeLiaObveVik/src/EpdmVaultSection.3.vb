' Models one vault entry of a connection profile as a section backed by an XML element. Its scalar
' settings are read and written through the base class's named property store, so each accessor
' only maps a fixed key string to a value. A new section gets its element from CreateElement, and
' CreateChildren then wraps that element's four container elements in typed child sections, which
' the read-only properties expose.
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports <xmlns:cw="http://www.solbelia.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
'------------------------------------------------------------------------------

''' <summary>
''' Represents an Epdm Vault
''' </summary>
Public Class EpdmVaultSection
    Inherits ConnectionBaseSection

#Region "constructors"

    ''' <summary>
    ''' Builds the section from its parent and serialized form, leaving all loading to the base
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal parent As ConnectionsSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Hands an existing element straight to the base rather than building one.
    ''' </summary>
    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

#End Region 'constructors

#Region "Profile Properties"

    <CategoryAttribute("General Properties")> _
    <IsEditableProperty()>
    Public Property VaultName As String
        Get
            ' The getter and setter must use the same key string, or they would address different
            ' stored values.
            Return Me.Property("VaultName").Value
        End Get
        Set(value As String)
            Me.Property("VaultName").Value = value
        End Set
    End Property

    <CategoryAttribute("General Properties")> _
    <IsEditableProperty()>
    Public Property VaultId As String
        Get
            Return Me.Property("VaultId").Value
        End Get
        Set(value As String)
            Me.Property("VaultId").Value = value
        End Set
    End Property

    <CategoryAttribute("General Properties")> _
    <IsEditableProperty()>
    Public Property AutoLogin As Boolean
        Get
            ' Unlike the string settings, this uses the typed accessor, so the stored value comes
            ' back as a Boolean.
            Return Me.TypedProperty(Of Boolean)("AutoLogin").TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("AutoLogin").TypedValue = value
        End Set
    End Property

    <CategoryAttribute("General Properties")> _
    <IsEditableProperty()>
    Public Property User As String
        Get
            Return Me.Property("User").Value
        End Get
        Set(value As String)
            Me.Property("User").Value = value
        End Set
    End Property

    <CategoryAttribute("General Properties")> _
    <IsEditableProperty()>
    Public Property Password As String
        Get
            ' The password is kept under its key like any other string setting, with no change
            ' made to it in this class.
            Return Me.Property("Password").Value
        End Get
        Set(value As String)
            Me.Property("Password").Value = value
        End Set
    End Property

#End Region 'Profile Properties


#Region "constructors"
    ''' <summary>
    ''' Adds no setup of its own, so only the implicit parameterless base constructor runs.
    ''' </summary>
    Public Sub New()
    End Sub

#End Region 'constructors

#Region "IProfileSectionMethods"

    ''' <summary>
    ''' Each call makes a new Guid Id. The four container names must match the lookups in
    ''' CreateChildren, which binds each child section to its element.
    ''' </summary>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' The XML literal takes the cw namespace from the Imports line, so every element name is
        ' qualified by it; the Id is the Guid's default hyphenated text form.
        Dim v = <cw:EpdmVault Id=<%= Guid.NewGuid.ToString %>>
                    <cw:Commands/>
                    <cw:Hooks/>
                    <cw:Tasks/>
                    <cw:CardButtons/>
                </cw:EpdmVault>

        Return v
    End Function

    ''' <summary>
    ''' The child sections are bound before the base call. Until this runs, the Commands, Hooks,
    ''' Tasks and CardButtons properties return Nothing.
    ''' </summary>
    Public Overrides Sub CreateChildren()
        ' The axis property yields the direct child elements named Commands in the cw namespace,
        ' and that sequence is what AddChild binds the typed section to.
        _commands = Me.AddChild(Of EpdmCommandsSection)(Me.Element.<cw:Commands>)
        _hooks = Me.AddChild(Of EpdmHooksSection)(Me.Element.<cw:Hooks>)
        _tasks = Me.AddChild(Of EpdmTasksSection)(Me.Element.<cw:Tasks>)
        _cardButtons = Me.AddChild(Of EpdmCardButtonsSection)(Me.Element.<cw:CardButtons>)

        MyBase.CreateChildren()
    End Sub

#End Region 'IProfileSectionMethods

#Region "declarations"

    ''' <summary>
    ''' Assigned only in CreateChildren.
    ''' </summary>
    Private _commands As EpdmCommandsSection
    Private _hooks As EpdmHooksSection
    Private _tasks As EpdmTasksSection
    Private _cardButtons As EpdmCardButtonsSection

#End Region 'declarations

#Region "properties"

    ''' <summary>
    ''' Hands back the field as CreateChildren left it; nothing is created on demand here.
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

#End Region ' properties

End Class

'------------------------------------------------------------------------------
End Namespace
