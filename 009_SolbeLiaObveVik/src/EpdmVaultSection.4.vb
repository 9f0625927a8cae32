' Represents a connection to a vault as a section over an EpdmVault element. It keeps the vault
' identity and login details as attributes and holds four child sections for commands, hooks,
' tasks and card buttons. CreateChildren binds each child section to its matching container
' element and registers it with AddChild. The child sections are exposed through read-only
' properties, which stay Nothing until CreateChildren has run.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">


Namespace SolbeLia.ObveVik
#If False Then
   ''' <summary>
   ''' Represents an connection to an Epdm vault.
   ''' </summary>
#End If
   Public Class EpdmVaultSection
      Inherits ConnectionBaseSection

#If False Then
      ''' <summary>
      ''' Creates a new section from a serialized section.
      ''' </summary>
#End If
      Public Sub New(
            ByVal parent As ConnectionsSection, ByVal serializedSection As SerializedProfileSection)

         MyBase.New(parent, serializedSection)
      End Sub

#Region "properties"

      Public Property VaultName() As String
         Get
            Return Element.@VaultName
         End Get
         Set(ByVal value As String)
            Element.@VaultName = value
         End Set
      End Property

      Public Property VaultId() As String
         Get
            Return Element.@VaultId
         End Get
         Set(ByVal value As String)
            Element.@VaultId = value
         End Set
      End Property

      Public Property AutoLogin() As Boolean
         Get
            ' AutoLogin reads as False when the attribute is missing or is anything other than
            ' "True" or "False" in any letter case.
            Dim result As Boolean, s As String
            s = Element.@AutoLogin
            result = False
            Boolean.TryParse(s, result)
            Return result
         End Get
         Set(ByVal value As Boolean)
            Dim s As String
            ' Stores "True" or "False", so the getter parses the value back unchanged.
            s = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Element.@AutoLogin = s
         End Set
      End Property

      Public Property User() As String
         Get
            Return Element.@User
         End Get
         Set(ByVal value As String)
            Element.@User = value
         End Set
      End Property

      Public Property Password() As String
         Get
            Return Element.@Password
         End Get
         Set(ByVal value As String)
            Element.@Password = value
         End Set
      End Property
#End Region


#If False Then
      ''' <summary>
      ''' Creates a new section.
      ''' </summary>
#End If
      Public Sub New(ByVal parent As ProfileSection)
         MyBase.New(parent)
         ' Called after the base constructor so that Element is in place when CreateChildren looks
         ' up the container elements.
         CreateChildren()
      End Sub

      Public Sub New(ByVal parent As ProfileSection, ByVal e As XElement)
         ' Does not call CreateChildren itself, so Commands, Hooks, Tasks and CardButtons stay
         ' Nothing unless it is called elsewhere.
         MyBase.New(parent, e)
      End Sub

      Protected Overrides Function CreateElement() As XElement
         Dim e As XElement

         ' Includes all four empty containers because CreateChildren calls First on each one and
         ' would throw if any were missing.
         e = <cw:EpdmVault Id="TempId">
                <cw:Commands/>
                <cw:Hooks/>
                <cw:Tasks/>
                <cw:CardButtons/>
             </cw:EpdmVault>

         Return e
      End Function

      Public Overrides Sub CreateChildren()
         ' The base children are created first, then the four vault sections in a fixed order:
         ' commands, hooks, tasks, card buttons.
         MyBase.CreateChildren()
         ' Each child is given the existing container element from this vault rather than a new
         ' one.
         _commands = New EpdmCommandsSection(Me, Element.<cw:Commands>.First())
         AddChild(_commands, -1)
         _hooks = New EpdmHooksSection(Me, Element.<cw:Hooks>.First())
         AddChild(_hooks, -1)
         _tasks = New EpdmTasksSection(Me, Element.<cw:Tasks>.First())
         AddChild(_tasks, -1)
         _cardButtons = New EpdmCardButtonsSection(Me, Element.<cw:CardButtons>.First())
         AddChild(_cardButtons, -1)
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

#Region "Fields"
      ''' <summary>
      ''' Assigned only in CreateChildren.
      ''' </summary>
      Private _commands As EpdmCommandsSection
      Private _hooks As EpdmHooksSection
      Private _tasks As EpdmTasksSection
      Private _cardButtons As EpdmCardButtonsSection
#End Region


#If False Then
      ''' <summary>
      ''' Gets the drag and drop behavior of this section.
      ''' </summary>
#End If
      Public Overrides ReadOnly Property DragDropBehavior() As DragDropBehavior
         Get
            Return ObveVik.DragDropBehavior.CanBeCopied
         End Get
      End Property
   End Class
End Namespace
