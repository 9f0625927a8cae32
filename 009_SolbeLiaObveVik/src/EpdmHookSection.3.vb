' Maps an EPDM hook definition, and the Hooks list that holds such definitions, onto XML profile
' elements. Name, Description, RunSynchronously and Activity go through the named properties of
' the base section. The hook's command types are stored as EpdmCommandType children of a
' CommandTypes element and converted with EpdmCommandType.Parse and ToXml. CommandTypeIds and
' CommandTypeId are both derived from the CommandTypes getter, so each read parses the XML again.
' EpdmHooksSection creates the empty Hooks element and, for legacy data, detaches its element and
' passes the EpdmHookDefinition children to the generic parser before the base step runs.
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports System.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
'------------------------------------------------------------------------------

''' <summary>
''' Represents a hook that runs a specific Activity when a specific EPDM command type occurs within EPDM.
''' </summary>
Public Class EpdmHookSection
    Inherits UserDefinedProfileSection

#Region "constructors"

    ''' <summary>
    ''' Used when a hook is created under a given Hooks collection from a serialized section. Both
    ''' arguments go straight to the base constructor.
    ''' </summary>
    Public Sub New(ByVal parent As EpdmHooksSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

#End Region 'constructors

#Region "Profile Properties"

    ''' <summary>
    ''' Gets or sets a unique name for the hook
    ''' </summary>
    ''' <value>The unique name to be given to the hook</value>
    ''' <remarks>This is the unique name of the hook within the Hooks section </remarks>
    <CategoryAttribute("General Properties")>
    <IsEditableProperty()>
    Public Property Name As String
        Get
            Return Me.Property("Name").Value
        End Get
        Set(ByVal value As String)
            Me.Property("Name").Value = value
        End Set
    End Property

    <IsEditableProperty()>
    <CategoryAttribute("General Properties")>
    Public Property RunSynchronously As Boolean
        Get
            ' Read through the typed accessor, so the stored value comes back as a Boolean.
            Return Me.TypedProperty(Of Boolean)("RunSynchronously").TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("RunSynchronously").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Climbs the Parent links starting from the immediate parent and returns the first
    ''' EpdmVaultSection found. Only ancestors are tested, never the hook itself. If the chain ends
    ''' without a vault, the result is Nothing.
    ''' </summary>
    Public Function GetParentVaultSection() As EpdmVaultSection
        Dim parent As ProfileSection = Me.Parent
        While parent IsNot Nothing
            If TypeOf parent Is EpdmVaultSection Then
                Return DirectCast(parent, EpdmVaultSection)
            End If
            parent = parent.Parent
        End While
        Return Nothing
    End Function

    <CategoryAttribute("General Properties")>
    <IsEditableProperty()>
    Public Property Description As String
        Get
            Return Me.Property("Description").Value
        End Get
        Set(value As String)
            Me.Property("Description").Value = value
        End Set
    End Property

#End Region 'Profile Properties

#Region "Profile Children"

    ''' <summary>
    ''' Gets or sets the activity to execute when this hook runs
    ''' </summary>
    ''' <value>The activity to execute when this hook runs</value>
    <CategoryAttribute("General Properties")>
    <IsActivityReference("EpdmHook")>
    Public Property Activity As ActivitySection
        Get
            Return Me.TypedProperty(Of ActivitySection)("Activity").TypedValue
        End Get
        Set(value As ActivitySection)
            Me.TypedProperty(Of ActivitySection)("Activity").TypedValue = value
        End Set
    End Property

    Public ReadOnly Property CommandTypeIds As IEnumerable(Of Integer)
        Get
            ' The projection runs lazily over a freshly parsed list. Ids follow document order and
            ' repeat wherever the XML repeats a command type.
            Return Me.CommandTypes.Select(Function(ct) ct.CommandId)
        End Get
    End Property

    ''' <summary>
    ''' Only the first command type counts. A hook whose CommandTypes element is empty yields -1.
    ''' </summary>
    Public ReadOnly Property CommandTypeId As Integer
        Get
            Dim commandType = Me.CommandTypes.FirstOrDefault()
            If commandType Is Nothing Then
                Return -1
            Else
                Return commandType.CommandId
            End If
        End Get
    End Property

    Public Property CommandTypes As IEnumerable(Of EpdmCommandType)
        Get
            Dim commandTypeList As New List(Of EpdmCommandType)
            Dim commandType As EpdmCommandType
            ' Elements for which EpdmCommandType.Parse returns Nothing are dropped, so the result
            ' can be shorter than the number of XML children.
            For Each commandTypeElement In Me.Element.<cw:CommandTypes>.<cw:EpdmCommandType>
                commandType = EpdmCommandType.Parse(commandTypeElement)
                If commandType IsNot Nothing Then
                    commandTypeList.Add(commandType)
                End If
            Next
            Return commandTypeList
        End Get
        Set(value As IEnumerable(Of EpdmCommandType))
            Dim commandTypesElements = Me.Element.<cw:CommandTypes>
            commandTypesElements.Elements().Remove()
            For Each commandType In value
                ' Needs a CommandTypes element, which CreateElement adds. Each entry is serialized
                ' by its own ToXml, in the order the value enumerates.
                commandTypesElements.First().Add(commandType.ToXml)
            Next
        End Set
    End Property

#End Region 'Profile Children

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' A fresh GUID gives each new hook its own Id. The empty CommandTypes child is the
        ' container the CommandTypes setter writes into.
        Dim e = <cw:EpdmHookDefinition Id=<%= Guid.NewGuid.ToString %>>
                    <cw:CommandTypes/>
                </cw:EpdmHookDefinition>
        Return e
    End Function

End Class

'------------------------------------------------------------------------------

''' <summary>
''' Serves as the collection of hooks that run within EPDM
''' </summary>
Public Class EpdmHooksSection
    Inherits BuiltinProfileSection

#Region "constructors"

    Friend Sub New()
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

#End Region 'constructors

    ''' <summary>
    ''' First detaches the Hooks element from any parent, then passes its EpdmHookDefinition
    ''' children, as EpdmHookSection items, to the generic parser. The base step runs last.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        If Me.Element.Parent IsNot Nothing Then
            Me.Element.Remove()
        End If

        Me.ParseLegacyData(Of EpdmHookSection)(Me.Element.<cw:EpdmHookDefinition>, "EPDM Commands", Nothing)

        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' A new Hooks element starts with no hook children.
        Return <cw:Hooks/>
    End Function

End Class

'------------------------------------------------------------------------------
End Namespace
