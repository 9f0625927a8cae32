' Describes one vault connection: its name, id and login settings, plus four child containers for
' commands, hooks, tasks and card buttons. CreateElement builds an EpdmVault element with a new Id
' and empty Commands, Hooks, Tasks and CardButtons elements. CreateChildren then wraps those
' elements in typed sections and keeps them in private fields. The Commands, Hooks, Tasks and
' CardButtons properties return those fields, so they are Nothing until CreateChildren has run.
Imports System.ComponentModel
Imports SolbeLia.Library.Common
Imports System.Xml.Linq
Namespace SolbeLia.ObveVik
''' <summary>
''' A section containing information defining an EPDM vault
''' </summary>
Public Class EpdmVaultSection : Inherits ConnectionBaseSection

    Public Sub New(ByVal parent As ConnectionsSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

#Region " Properties "

    ''' <summary>
    ''' Gets or sets the name of this section.
    ''' </summary>
    <Category("GeneralProperties")>
    <IsEditableProperty()>
    Public Property VaultName() As String
        Get
            Return Me.Property("VaultName").Value
        End Get
        Set(ByVal value As String)
            Me.Property("VaultName").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the id for this vault
    ''' </summary>
    <Category("GeneralProperties")>
    <IsEditableProperty()>
    Public Property VaultId() As String
        Get
            ' Stored under the VaultId key, not in the Id attribute that CreateElement sets to a
            ' GUID.
            Return Me.Property("VaultId").Value
        End Get
        Set(ByVal value As String)
            Me.Property("VaultId").Value = value
        End Set
    End Property

    ''' <summary>
    ''' determines if automatic login should be attempted when the vault is opened
    ''' </summary>
    <IsEditableProperty()>
    <Category("GeneralProperties")>
    Public Property AutoLogin As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("AutoLogin").TypedValue
        End Get
        Set(ByVal value As Boolean)
            Me.TypedProperty(Of Boolean)("AutoLogin").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' the vault user name that is configured to be used to open this vault.
    ''' </summary>
    <Category("GeneralProperties")>
    <IsEditableProperty()>
    Public Property User() As String
        Get
            Return Me.Property("User").Value
        End Get
        Set(ByVal value As String)
            Me.Property("User").Value = value
        End Set
    End Property


    ''' <summary>
    ''' indicates the password for a user
    ''' </summary>
    <IsEditableProperty()>
    <Category("GeneralProperties")>
    Public Property Password As String
        Get
            Return Me.Property("Password").Value
        End Get
        Set(ByVal value As String)
            Me.Property("Password").Value = value
        End Set
    End Property

#End Region

#Region " Construction "

    Public Sub New()
    End Sub

    Protected Overrides Function CreateElement() As XElement
        Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")
        Dim commands As XName = ns.GetName("Commands")
        Dim hooks As XName = ns.GetName("Hooks")
        Dim tasks As XName = ns.GetName("Tasks")
        Dim buttons As XName = ns.GetName("CardButtons")

        Dim n = New XElement(ns.GetName("EpdmVault"))
        With n
            ' A fresh GUID string becomes the unqualified Id, and the cw prefix is declared for
            ' the profile namespace on the vault root.
            .Add(New XAttribute(XNamespace.Get("").GetName("Id"), Guid.NewGuid.ToString))
            .Add(New XAttribute(XNamespace.Xmlns + "cw", ns))
            ' CreateChildren looks up these four empty containers by the same names. A vault
            ' element that lacks one of them gives AddChild an empty sequence for that container.
            .Add(New XElement(commands))
            .Add(New XElement(hooks))
            .Add(New XElement(tasks))
            .Add(New XElement(buttons))
        End With

        Return n
    End Function


#Region " Child sections parsing "

    ''' <summary>
    ''' Builds the typed child sections from the current element. The four element names must stay
    ''' identical to those written by CreateElement, or the matching container would not be found.
    ''' </summary>
    Public Overrides Sub CreateChildren()
        Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")
        Dim commands As XName = ns.GetName("Commands")
        Dim hooks As XName = ns.GetName("Hooks")
        Dim tasks As XName = ns.GetName("Tasks")
        Dim buttons As XName = ns.GetName("CardButtons")

        ' Each AddChild result is stored, so the read-only properties below return it without
        ' searching the XML again.
        _Commands = AddChild(Of EpdmCommandsSection)(Me.Element.Elements(commands))
        _Hooks = AddChild(Of EpdmHooksSection)(Me.Element.Elements(hooks))
        _Tasks = AddChild(Of EpdmTasksSection)(Me.Element.Elements(tasks))
        _CardButtons = AddChild(Of EpdmCardButtonsSection)(Me.Element.Elements(buttons))

        ' The base call runs after the four fields are assigned, so they are already set when it
        ' executes.
        MyBase.CreateChildren()

    End Sub


    ''' <summary>
    ''' This field and the three after it are assigned only in CreateChildren and exposed through
    ''' read-only properties. They stay Nothing on an instance whose children have not been created.
    ''' </summary>
    Private _Commands As EpdmCommandsSection

    Public ReadOnly Property Commands As EpdmCommandsSection
        Get
            Return _Commands
        End Get
    End Property

    Private _Hooks As EpdmHooksSection

    Public ReadOnly Property Hooks As EpdmHooksSection
        Get
            Return _Hooks
        End Get
    End Property

    Private _Tasks As EpdmTasksSection

    Public ReadOnly Property Tasks As EpdmTasksSection
        Get
            Return _Tasks
        End Get
    End Property

    Private _CardButtons As EpdmCardButtonsSection

    Public ReadOnly Property CardButtons As EpdmCardButtonsSection
        Get
            Return _CardButtons
        End Get
    End Property

#End Region

#End Region

End Class
End Namespace
