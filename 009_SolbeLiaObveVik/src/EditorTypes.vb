' Models one vault's configuration in an XML profile as a tree of sections. EpdmVaultSection
' creates an element holding four empty containers. In CreateChildren it wraps each container in a
' builtin collection section. When ParseLegacyData runs, each collection section detaches its own
' element from its parent, passes its definition children to the generic ParseLegacyData(Of T)
' with a label, and then calls the base class. The command, hook and task definitions keep scalar
' settings in string-keyed Property and TypedProperty entries, but store list settings (menu
' flags, command types) as child elements inside a container that their CreateElement adds from
' the start.
Option Strict On
Option Explicit On

Imports SolbeLia.ObveVik
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' Collection section for card buttons, built by EpdmVaultSection.CreateChildren over the
''' CardButtons container of a vault element.
''' </summary>
Public Class EpdmCardButtonsSection
   Inherits BuiltinProfileSection
#Region "Construction"
   ''' <summary>
   ''' Friend constructors limit creation to this assembly; both pass straight to the base class.
   ''' </summary>
   Friend Sub New()
      MyBase.New()
   End Sub

   Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
   End Sub
#End Region
#Region "Legacy Data"
   ''' <summary>
   ''' Parses legacy data and repopulates the elements collection with the new section classes.
   ''' </summary>
   ''' <remarks>
   ''' Overriding this method and loading nothing into the elements list effectively removes these
   ''' types of child sections from the profile.
   ''' </remarks>
   Protected Overrides Sub ParseLegacyData()
      ' XElement.Remove throws InvalidOperationException when the element has no parent, so the
      ' check lets this run on an element that is already detached.
      If Element.Parent IsNot Nothing Then
         Element.Remove()
      End If

      ' Detaching keeps the element's own children, so this query still finds the definition
      ' entries; only EpdmCardButtonDefinition elements in the cw namespace are passed.
      ParseLegacyData(Of EpdmCardButtonSection)(Element.<cw:EpdmCardButtonDefinition>, "Card buttons", Nothing)
      ' The typed parse runs first and the base implementation afterwards, the same order every
      ' collection section in this file uses.
      MyBase.ParseLegacyData()
   End Sub
#End Region
#Region "Methods"
   Protected Overrides Function CreateElement() As XElement
      ' The name must match the Element.<cw:CardButtons> query in EpdmVaultSection.CreateChildren.
      Dim e = <cw:CardButtons/>
      Return e
   End Function
#End Region
End Class
''' <summary>
''' A single command definition whose menu flags are stored as EpdmMenuFlag children of a Flags
''' element.
''' </summary>
Public Class EpdmCommandSection
   Inherits UserDefinedProfileSection
#Region "Construction"
   ''' <summary>
   ''' Three ways to build the section: from a parent and a serialized section, from an existing
   ''' element, or empty. Each passes its arguments unchanged to the base.
   ''' </summary>
   Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
   End Sub

   Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
   End Sub

   Public Sub New()
      MyBase.New()
   End Sub
#End Region
#Region "Properties"
   ''' <summary>
   ''' Getter and setter use the same string key, and the key rather than the VB property name
   ''' decides which stored entry is used, so both keys must change together.
   ''' </summary>
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property Name As String
      Get
         Return [Property]("Name").Value
      End Get
      Set(value As String)
         [Property]("Name").Value = value
      End Set
   End Property
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property Description As String
      Get
         Return [Property]("Description").Value
      End Get
      Set(value As String)
         [Property]("Description").Value = value
      End Set
   End Property
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property MenuString As String
      Get
         Return [Property]("MenuString").Value
      End Get
      Set(value As String)
         [Property]("MenuString").Value = value
      End Set
   End Property
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property StatusBarHelp As String
      Get
         Return [Property]("StatusBarHelp").Value
      End Get
      Set(value As String)
         [Property]("StatusBarHelp").Value = value
      End Set
   End Property
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property ToolbarToolTip As String
      Get
         Return [Property]("ToolbarToolTip").Value
      End Get
      Set(value As String)
         [Property]("ToolbarToolTip").Value = value
      End Set
   End Property
   ''' <summary>
   ''' TypedProperty(Of Integer) does the conversion, so this accessor exposes an Integer where the
   ''' string accessors above expose the raw Value.
   ''' </summary>
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property ToolbarButtonIndex As Integer
      Get
         Return TypedProperty(Of Integer)("ToolbarButtonIndex").TypedValue
      End Get
      Set(value As Integer)
         TypedProperty(Of Integer)("ToolbarButtonIndex").TypedValue = value
      End Set
   End Property
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property ToolbarImageId As String
      Get
         Return [Property]("ToolbarImageId").Value
      End Get
      Set(value As String)
         [Property]("ToolbarImageId").Value = value
      End Set
   End Property
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property RunSynchronously As Boolean
      Get
         Return TypedProperty(Of Boolean)("RunSynchronously").TypedValue
      End Get
      Set(value As Boolean)
         TypedProperty(Of Boolean)("RunSynchronously").TypedValue = value
      End Set
   End Property
   ''' <summary>
   ''' The flags bypass Property and live directly in the XML, so this property has no editing
   ''' attributes and is read again from the element on each Get.
   ''' </summary>
   Public Property MenuFlags As IEnumerable(Of Integer)
      Get
         Dim l As New List(Of Integer)
         ' Every Flags child of the element is searched, so entries under a second Flags container
         ' would be returned too, although the setter writes only to the first one.
         For Each fl In Element.<cw:Flags>.<cw:EpdmMenuFlag>
            Dim f As Integer
            ' A FlagId that is missing or not an integer makes TryParse return False, and that
            ' entry is skipped. For example, FlagId="8" yields 8, while FlagId="x" yields nothing.
            If Integer.TryParse(fl.@FlagId, f) Then
               l.Add(f)
            End If
         Next
         ' The returned list is a fresh copy; changing it leaves the XML untouched, so changes
         ' must go through the setter.
         Return l
      End Get
      Set(value As IEnumerable(Of Integer))
         ' All existing flag entries are removed before any new one is added. Assigning an empty
         ' sequence therefore clears the flags, and the loop below throws if value is Nothing.
         Dim menuFlagSet = Element.<cw:Flags>
         menuFlagSet.Elements.Remove()
         For Each f In value
            ' First throws InvalidOperationException if the element has no Flags child.
            ' CreateElement adds one, but an element lacking it fails here as soon as value has an
            ' item.
            Dim root = menuFlagSet.First
            ' The embedded expression writes the integer as attribute text, so 8 becomes
            ' FlagId="8", which the getter's TryParse reads back as 8.
            Dim nei = <cw:EpdmMenuFlag FlagId=<%= f %>/>
            root.Add(nei)
         Next
      End Set
   End Property
   <IsActivityReference("EpdmCommand")>
   <PropertyCategory("GeneralProperties")>
   Public Property Activity As ActivitySection
      Get
         Return TypedProperty(Of ActivitySection)("Activity").TypedValue
      End Get
      Set(value As ActivitySection)
         TypedProperty(Of ActivitySection)("Activity").TypedValue = value
      End Set
   End Property
#End Region
#Region "Methods"
   Protected Overrides Function CreateElement() As XElement
      ' The Id is a new GUID in its hyphenated 36-character form. The empty Flags child is the
      ' container the MenuFlags setter appends to.
      Dim neiElement = <cw:EpdmCommandDefinition Id=<%= Guid.NewGuid.ToString %>>
                          <cw:Flags/>
                       </cw:EpdmCommandDefinition>
      Return neiElement
   End Function
#End Region
End Class
''' <summary>
''' Collection section for command definitions, built over the Commands container of a vault
''' element.
''' </summary>
Public Class EpdmCommandsSection
   Inherits BuiltinProfileSection
#Region "Construction"
   Friend Sub New()
      MyBase.New()
   End Sub

   Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
   End Sub
#End Region
#Region "Legacy Data"
   ''' <summary>
   ''' Parses legacy data and repopulates the elements collection with the new section classes.
   ''' </summary>
   ''' <remarks>
   ''' Overriding this method and loading nothing into the elements list effectively removes these
   ''' types of child sections from the profile.
   ''' </remarks>
   Protected Overrides Sub ParseLegacyData()
      If Element.Parent IsNot Nothing Then
         Element.Remove()
      End If

      ParseLegacyData(Of EpdmCommandSection)(Element.<cw:EpdmCommandDefinition>, "EPDM Commands", Nothing)
      MyBase.ParseLegacyData()
   End Sub
#End Region
#Region "Methods"
   Protected Overrides Function CreateElement() As XElement
      Dim neiElement = <cw:Commands/>
      Return neiElement
   End Function
#End Region
End Class
''' <summary>
''' A hook definition that holds a CommandTypes container; the CommandTypes property parses and
''' writes the EpdmCommandType children inside it.
''' </summary>
Public Class EpdmHookSection
   Inherits UserDefinedProfileSection
#Region "Construction"
   Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
   End Sub

   Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
   End Sub

   Public Sub New()
      MyBase.New()
   End Sub
#End Region
#Region "Properties"
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property Name As String
      Get
         Return [Property]("Name").Value
      End Get
      Set(value As String)
         [Property]("Name").Value = value
      End Set
   End Property
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property RunSynchronously As Boolean
      Get
         Return TypedProperty(Of Boolean)("RunSynchronously").TypedValue
      End Get
      Set(value As Boolean)
         TypedProperty(Of Boolean)("RunSynchronously").TypedValue = value
      End Set
   End Property
   ''' <summary>
   ''' Starts at the immediate parent and walks up the Parent chain, returning the nearest
   ''' EpdmVaultSection. For example, if the parent is a hooks collection with a vault above it, the
   ''' second step returns the vault. Returns Nothing when the walk runs past the root first.
   ''' </summary>
   Public Function GetParentVaultSection() As EpdmVaultSection
      Dim c As ProfileSection = Parent
      Do While c IsNot Nothing
         ' TypeOf also matches classes derived from EpdmVaultSection, so a derived vault type also
         ' ends the walk.
         If TypeOf c Is EpdmVaultSection Then
            Return CType(c, EpdmVaultSection)
         End If
         c = c.Parent
      Loop
      Return Nothing
   End Function
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property Description As String
      Get
         Return [Property]("Description").Value
      End Get
      Set(value As String)
         [Property]("Description").Value = value
      End Set
   End Property
   <IsActivityReference("EpdmHook")>
   <PropertyCategory("GeneralProperties")>
   Public Property Activity As ActivitySection
      Get
         Return TypedProperty(Of ActivitySection)("Activity").TypedValue
      End Get
      Set(value As ActivitySection)
         TypedProperty(Of ActivitySection)("Activity").TypedValue = value
      End Set
   End Property
   ''' <summary>
   ''' CommandTypes is evaluated once and returns a list snapshot. The Select is deferred over that
   ''' snapshot, so later XML changes do not appear in a sequence already obtained.
   ''' </summary>
   Public ReadOnly Property CommandTypeIds As IEnumerable(Of Integer)
      Get
         Return CommandTypes.Select(Function(ct) ct.CommandId)
      End Get
   End Property
   ''' <summary>
   ''' Only the first parsed command type counts, and -1 means none. Two types with ids 5 and 7 give
   ''' 5; a container whose entries all fail to parse gives -1.
   ''' </summary>
   Public ReadOnly Property CommandTypeId As Integer
      Get
         Dim ct = CommandTypes.FirstOrDefault
         If ct Is Nothing Then Return -1
         Return ct.CommandId
      End Get
   End Property
   Public Property CommandTypes As IEnumerable(Of EpdmCommandType)
      Get
         Dim l As New List(Of EpdmCommandType)
         ' Entries for which EpdmCommandType.Parse returns Nothing are dropped, so the list can be
         ' shorter than the number of XML children.
         For Each ctNode In Element.<cw:CommandTypes>.<cw:EpdmCommandType>
            Dim ct = EpdmCommandType.Parse(ctNode)
            If ct Is Nothing Then Continue For
            l.Add(ct)
         Next
         Return l
      End Get
      Set(value As IEnumerable(Of EpdmCommandType))
         ' Works like MenuFlags: all old entries are removed first, then each new one is
         ' serialized by ToXml and appended to the first CommandTypes container. First throws if
         ' that container is missing and value has an item.
         Dim commandTypesNode = Element.<cw:CommandTypes>
         commandTypesNode.Elements.Remove()
         For Each ct In value
            Dim root = commandTypesNode.First
            root.Add(ct.ToXml)
         Next
      End Set
   End Property
#End Region
#Region "Methods"
   Protected Overrides Function CreateElement() As XElement
      ' Starts with an empty CommandTypes container so the CommandTypes setter has a place to
      ' append.
      Dim neiElement = <cw:EpdmHookDefinition Id=<%= Guid.NewGuid.ToString %>>
                          <cw:CommandTypes/>
                       </cw:EpdmHookDefinition>
      Return neiElement
   End Function
#End Region
End Class
''' <summary>
''' Collection section for hook definitions, built over the Hooks container of a vault element.
''' </summary>
Public Class EpdmHooksSection
   Inherits BuiltinProfileSection
#Region "Construction"
   Friend Sub New()
      MyBase.New()
   End Sub

   Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
   End Sub
#End Region
#Region "Legacy Data"
   ''' <summary>
   ''' Parses legacy data and repopulates the elements collection with the new section classes.
   ''' </summary>
   ''' <remarks>
   ''' Overriding this method and loading nothing into the elements list effectively removes these
   ''' types of child sections from the profile.
   ''' </remarks>
   Protected Overrides Sub ParseLegacyData()
      If Element.Parent IsNot Nothing Then
         Element.Remove()
      End If

      ParseLegacyData(Of EpdmHookSection)(Element.<cw:EpdmHookDefinition>, "EPDM Commands", Nothing)
      MyBase.ParseLegacyData()
   End Sub
#End Region
#Region "Methods"
   Protected Overrides Function CreateElement() As XElement
      Dim neiElement = <cw:Hooks/>
      Return neiElement
   End Function
#End Region
End Class
''' <summary>
''' Task definition with separate launch and run activity references, plus menu flags kept under a
''' MenuFlags container.
''' </summary>
Public Class EpdmTaskSection
   Inherits UserDefinedProfileSection
#Region "Construction"
   Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
   End Sub

   Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
   End Sub

   Public Sub New()
      MyBase.New()
   End Sub
#End Region
#Region "Properties"
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property Name As String
      Get
         Return [Property]("Name").Value
      End Get
      Set(value As String)
         [Property]("Name").Value = value
      End Set
   End Property
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property Description As String
      Get
         Return [Property]("Description").Value
      End Get
      Set(value As String)
         [Property]("Description").Value = value
      End Set
   End Property
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property MenuString As String
      Get
         Return [Property]("MenuString").Value
      End Get
      Set(value As String)
         [Property]("MenuString").Value = value
      End Set
   End Property
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property StatusBarHelp As String
      Get
         Return [Property]("StatusBarHelp").Value
      End Get
      Set(value As String)
         [Property]("StatusBarHelp").Value = value
      End Set
   End Property
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property HasMenuCommand As Boolean
      Get
         Return TypedProperty(Of Boolean)("HasMenuCommand").TypedValue
      End Get
      Set(value As Boolean)
         TypedProperty(Of Boolean)("HasMenuCommand").TypedValue = value
      End Set
   End Property
   <IsEditableProperty()>
   <PropertyCategory("GeneralProperties")>
   Public Property RunSynchronously As Boolean
      Get
         Return TypedProperty(Of Boolean)("RunSynchronously").TypedValue
      End Get
      Set(value As Boolean)
         TypedProperty(Of Boolean)("RunSynchronously").TypedValue = value
      End Set
   End Property
   <IsActivityReference("EpdmTask")>
   <PropertyCategory("GeneralProperties")>
   Public Property LaunchActivity As ActivitySection
      Get
         Return TypedProperty(Of ActivitySection)("LaunchActivity").TypedValue
      End Get
      Set(value As ActivitySection)
         TypedProperty(Of ActivitySection)("LaunchActivity").TypedValue = value
      End Set
   End Property
   <IsActivityReference("EpdmTask")>
   <PropertyCategory("GeneralProperties")>
   Public Property RunActivity As ActivitySection
      Get
         Return TypedProperty(Of ActivitySection)("RunActivity").TypedValue
      End Get
      Set(value As ActivitySection)
         TypedProperty(Of ActivitySection)("RunActivity").TypedValue = value
      End Set
   End Property
   Public Property MenuFlags As IEnumerable(Of Integer)
      Get
         Dim l As New List(Of Integer)
         ' The container here is named MenuFlags, matching this class's CreateElement. A Flags
         ' query, as used by the command section, would find nothing on a task element.
         For Each fl In Element.<cw:MenuFlags>.<cw:EpdmMenuFlag>
            Dim f As Integer
            If Integer.TryParse(fl.@FlagId, f) Then
               l.Add(f)
            End If
         Next
         Return l
      End Get
      Set(value As IEnumerable(Of Integer))
         ' Clears all EpdmMenuFlag entries first, then appends each value to the first MenuFlags
         ' container, which must exist once value has an item.
         Dim menuFlagSet = Element.<cw:MenuFlags>
         menuFlagSet.Elements.Remove()
         For Each f In value
            Dim root = menuFlagSet.First
            Dim nei = <cw:EpdmMenuFlag FlagId=<%= f %>/>
            root.Add(nei)
         Next
      End Set
   End Property
#End Region
#Region "Methods"
   Protected Overrides Function CreateElement() As XElement
      Dim neiElement = <cw:EpdmTaskDefinition Id=<%= Guid.NewGuid.ToString %>>
                          <cw:MenuFlags/>
                       </cw:EpdmTaskDefinition>
      Return neiElement
   End Function
#End Region
End Class
''' <summary>
''' Collection section for task definitions, built over the Tasks container of a vault element.
''' </summary>
Public Class EpdmTasksSection
   Inherits BuiltinProfileSection
#Region "Construction"
   Friend Sub New()
      MyBase.New()
   End Sub

   Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
   End Sub
#End Region
#Region "Legacy Data"
   ''' <summary>
   ''' Parses legacy data and repopulates the elements collection with the new section classes.
   ''' </summary>
   ''' <remarks>
   ''' Overriding this method and loading nothing into the elements list effectively removes these
   ''' types of child sections from the profile.
   ''' </remarks>
   Protected Overrides Sub ParseLegacyData()
      If Element.Parent IsNot Nothing Then
         Element.Remove()
      End If

      ParseLegacyData(Of EpdmTaskSection)(Element.<cw:EpdmTaskDefinition>, "EPDM Tasks", Nothing)
      MyBase.ParseLegacyData()
   End Sub
#End Region
#Region "Methods"
   Protected Overrides Function CreateElement() As XElement
      Dim neiElement = <cw:Tasks/>
      Return neiElement
   End Function
#End Region
End Class
''' <summary>
''' Connection section for one vault. It holds vault and login settings and, once CreateChildren has
''' run, the four collection sections for its commands, hooks, tasks and card buttons.
''' </summary>
Public Class EpdmVaultSection
   Inherits ConnectionSectionBase
#Region "Construction"
   Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
   End Sub

   Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
   End Sub

   Public Sub New()
      MyBase.New()
   End Sub
#End Region
#Region "Properties"
   <IsEditableProperty()>
   <PropertyCategory("Connection")>
   Public Property VaultName As String
      Get
         Return [Property]("VaultName").Value
      End Get
      Set(value As String)
         [Property]("VaultName").Value = value
      End Set
   End Property
   <IsEditableProperty()>
   <PropertyCategory("Connection")>
   Public Property VaultId As String
      Get
         Return [Property]("VaultId").Value
      End Get
      Set(value As String)
         [Property]("VaultId").Value = value
      End Set
   End Property
   <IsEditableProperty()>
   <PropertyCategory("Login")>
   Public Property AutoLogin As Boolean
      Get
         Return TypedProperty(Of Boolean)("AutoLogin").TypedValue
      End Get
      Set(value As Boolean)
         TypedProperty(Of Boolean)("AutoLogin").TypedValue = value
      End Set
   End Property
   <IsEditableProperty()>
   <PropertyCategory("Login")>
   Public Property User As String
      Get
         Return [Property]("User").Value
      End Get
      Set(value As String)
         [Property]("User").Value = value
      End Set
   End Property
   ''' <summary>
   ''' The declaration differs from User's only by IsPassword on the attribute; the getter returns
   ''' the stored Value as is.
   ''' </summary>
   <IsEditableProperty(IsPassword:=True)>
   <PropertyCategory("Login")>
   Public Property Password As String
      Get
         Return [Property]("Password").Value
      End Get
      Set(value As String)
         [Property]("Password").Value = value
      End Set
   End Property
   ''' <summary>
   ''' Reads EncryptedExpression from the same "Password" entry whose Value the Password property
   ''' returns, so both views come from one stored entry.
   ''' </summary>
   Public ReadOnly Property DecryptedPassord As String
      Get
         Return [Property]("Password").EncryptedExpression
      End Get
   End Property
#End Region
#Region "Methods"
   ''' <summary>
   ''' Creates a new instance of the node, appending the ID attribute to the new node.
   ''' </summary>
   Protected Overrides Function CreateElement() As XElement
      ' The four child names must match the axis queries in CreateChildren, which passes each
      ' matching sequence to AddChild.
      Dim profileNode = <cw:EpdmVault Id=<%= Guid.NewGuid.ToString %>>
                           <cw:Commands/>
                           <cw:Hooks/>
                           <cw:Tasks/>
                           <cw:CardButtons/>
                        </cw:EpdmVault>
      Return profileNode
   End Function

   ''' <summary>
   ''' Creates child sections.
   ''' </summary>
   Public Overrides Sub CreateChildren()
      ' The fields are assigned before the base call, so Commands, Hooks, Tasks and CardButtons
      ' return Nothing until CreateChildren has run.
      _commands = AddChild(Of EpdmCommandsSection)(Element.<cw:Commands>)
      _hooks = AddChild(Of EpdmHooksSection)(Element.<cw:Hooks>)
      _tasks = AddChild(Of EpdmTasksSection)(Element.<cw:Tasks>)
      _cardButtons = AddChild(Of EpdmCardButtonsSection)(Element.<cw:CardButtons>)
      MyBase.CreateChildren()
   End Sub
#End Region
#Region "Child Sections"
   Public ReadOnly Property Commands As EpdmCommandsSection
      Get
         Return _commands
      End Get
   End Property
   ''' <summary>
   ''' Backing field that only CreateChildren assigns.
   ''' </summary>
   Private _commands As EpdmCommandsSection
   Public ReadOnly Property Hooks As EpdmHooksSection
      Get
         Return _hooks
      End Get
   End Property
   Private _hooks As EpdmHooksSection
   Public ReadOnly Property Tasks As EpdmTasksSection
      Get
         Return _tasks
      End Get
   End Property
   Private _tasks As EpdmTasksSection
   Public ReadOnly Property CardButtons As EpdmCardButtonsSection
      Get
         Return _cardButtons
      End Get
   End Property
   Private _cardButtons As EpdmCardButtonsSection
#End Region
End Class
''' <summary>
''' Collection section in the fn namespace for directory name definitions, following the same
''' detach-then-parse legacy pattern as the vault collections.
''' </summary>
Public Class DirectoryNamesSection
   Inherits BuiltinProfileSection
#Region "Methods"
   Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
   End Sub
   Friend Sub New()
      MyBase.New()
   End Sub
   ''' <summary>
   ''' Parses legacy data and repopulates the elements collection with the new section classes.
   ''' </summary>
   ''' <remarks>
   ''' Overriding this method and loading nothing into the elements list effectively removes these
   ''' types of child sections from the profile.
   ''' </remarks>
   Protected Overrides Sub ParseLegacyData()
      If Element.Parent IsNot Nothing Then
         Element.Remove()
      End If

      ' Unlike the cw-based collections, this query matches DirectoryNameDefinition elements in
      ' the fn namespace.
      ParseLegacyData(Of DirectoryNameDefinitionSection)(Element.<fn:DirectoryNameDefinition>, "DirectoryName Definitions", Nothing)
      MyBase.ParseLegacyData()
   End Sub

   Protected Overrides Function CreateElement() As XElement
      Dim neiElement = <fn:DirectoryNameDefinitions/>
      Return neiElement
   End Function
#End Region
End Class
''' <summary>
''' Adds no properties; it differs from its base class only in the element it creates.
''' </summary>
Public Class ParentValueSection
   Inherits FilenameDefinitionElementSection
#Region "Construction"
   Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
   End Sub

   Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
   End Sub

   Public Sub New()
      MyBase.New()
   End Sub
#End Region
#Region "Methods"
   ''' <summary>
   ''' Creates a new instance of the node, appending the ID attribute to the new node.
   ''' </summary>
   Protected Overrides Function CreateElement() As XElement
      ' A self-closing ParentValue element that carries only a new GUID Id and no child
      ' containers.
      Dim neiElement = <fn:ParentValue Id=<%= Guid.NewGuid.ToString %>/>
      Return neiElement
   End Function
#End Region
End Class
End Namespace
