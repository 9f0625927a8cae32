' Maps an EPDM command definition, and the Commands list that holds such definitions, onto XML
' profile elements. EpdmCommandSection exposes each setting as a property that reads and writes a
' named property of the base profile section. MenuFlags is the exception: it reads and rewrites
' EpdmMenuFlag children of the Flags element directly. CreateElement builds a new definition with
' a fresh GUID Id and an empty Flags child, and the MenuFlags setter depends on that child.
' EpdmCommandsSection supplies the empty Commands element. For legacy data, it detaches its
' element, passes the EpdmCommandDefinition children to the generic parser, and then runs the base
' step.
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports <xmlns:cw="http://www.solbelia.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
'------------------------------------------------------------------------------

''' <summary>
''' Represents a menu command, toolbar command, and task that can be run within the EPDM client.
''' </summary>
Public Class EpdmCommandSection
    Inherits UserDefinedProfileSection

#Region "constructors"

    ''' <summary>
    ''' Used when a command is created under a given Commands collection from a serialized section.
    ''' Both arguments go straight to the base constructor.
    ''' </summary>
    Public Sub New(ByVal parent As EpdmCommandsSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Hands an existing XML element to the base constructor rather than passing a parent and
    ''' serialized section.
    ''' </summary>
    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

#End Region 'constructors

#Region "Profile Properties"

    ''' <summary>
    ''' Gets Or sets a unique name for the command
    ''' </summary>
    ''' <value>The unique name for the command</value>
    ''' <remarks>This Is the unique name of the command within the commands section </remarks>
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
    Public Property Description As String
        Get
            Return Me.Property("Description").Value
        End Get
        Set(value As String)
            Me.Property("Description").Value = value
        End Set
    End Property

    <CategoryAttribute("General Properties")>
    <IsEditableProperty()>
    Public Property MenuString As String
        Get
            Return Me.Property("MenuString").Value
        End Get
        Set(value As String)
            Me.Property("MenuString").Value = value
        End Set
    End Property

    <IsEditableProperty()>
    <CategoryAttribute("General Properties")>
    Public Property StatusBarHelp As String
        Get
            Return Me.Property("StatusBarHelp").Value
        End Get
        Set(value As String)
            Me.Property("StatusBarHelp").Value = value
        End Set
    End Property

    <CategoryAttribute("General Properties")>
    <IsEditableProperty()>
    Public Property ToolbarToolTip As String
        Get
            Return Me.Property("ToolbarToolTip").Value
        End Get
        Set(value As String)
            Me.Property("ToolbarToolTip").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Read and written through the typed accessor, so callers get an Integer rather than the
    ''' stored text.
    ''' </summary>
    <CategoryAttribute("General Properties")>
    <IsEditableProperty()>
    Public Property ToolbarButtonIndex As Integer
        Get
            Return Me.TypedProperty(Of Integer)("ToolbarButtonIndex").TypedValue
        End Get
        Set(value As Integer)
            Me.TypedProperty(Of Integer)("ToolbarButtonIndex").TypedValue = value
        End Set
    End Property

    <CategoryAttribute("General Properties")>
    <IsEditableProperty()>
    Public Property ToolbarImageId As String
        Get
            Return Me.Property("ToolbarImageId").Value
        End Get
        Set(value As String)
            Me.Property("ToolbarImageId").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Like ToolbarButtonIndex, this goes through the typed accessor, here as a Boolean.
    ''' </summary>
    <CategoryAttribute("General Properties")>
    <IsEditableProperty()>
    Public Property RunSynchronously As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("RunSynchronously").TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("RunSynchronously").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the settings above, the flags are not a named profile property. They live as
    ''' elements, and the property carries no editing or category attribute.
    ''' </summary>
    Public Property MenuFlags As IEnumerable(Of Integer)
        Get
            ' The getter builds a new list on every read, so adding to the returned collection
            ' does not change the XML.
            Dim flagList As New List(Of Integer)

            Dim flagId As Integer
            For Each flagElement In Me.Element.<cw:Flags>.<cw:EpdmMenuFlag>
                If Integer.TryParse(flagElement.@FlagId, flagId) Then
                    flagList.Add(flagId)
                End If
            Next
            Return flagList
        End Get
        Set(value As IEnumerable(Of Integer))
            Dim flagsElements = Me.Element.<cw:Flags>
            flagsElements.Elements().Remove()
            For Each id In value
                ' Needs at least one Flags element, which CreateElement adds to new definitions.
                ' If there are several, every new flag goes to the first one.
                Dim flagsElement = flagsElements.First()
                ' Each id is written as a FlagId attribute, the same attribute the getter parses
                ' back.
                Dim flagElement = <cw:EpdmMenuFlag FlagId=<%= id %>/>
                flagsElement.Add(flagElement)
            Next
        End Set
    End Property

#End Region 'Profile Properties

#Region "Profile Children"

    ''' <summary>
    ''' Gets or sets the activity to execute 
    ''' </summary>
    ''' <value>The activity to execute</value>
    <IsActivityReference("EpdmCommand")>
    <CategoryAttribute("General Properties")>
    Public Property Activity As ActivitySection
        Get
            ' The referenced activity is stored as a typed ActivitySection property rather than as
            ' text.
            Return Me.TypedProperty(Of ActivitySection)("Activity").TypedValue
        End Get
        Set(value As ActivitySection)
            Me.TypedProperty(Of ActivitySection)("Activity").TypedValue = value
        End Set
    End Property

#End Region 'Profile Children

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' A fresh GUID gives each new definition its own Id. The empty Flags child is the
        ' container the MenuFlags setter writes into.
        Dim e = <cw:EpdmCommandDefinition Id=<%= Guid.NewGuid.ToString %>>
                    <cw:Flags/>
                </cw:EpdmCommandDefinition>
        Return e
    End Function

End Class

'------------------------------------------------------------------------------

''' <summary>
''' Serves as the collection of all Menu Commands for use in EPDM
''' </summary>
Public Class EpdmCommandsSection
    Inherits BuiltinProfileSection

#Region "constructors"

    Friend Sub New()
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

#End Region 'constructors

    ''' <summary>
    ''' First detaches the Commands element from any parent; an element that has no parent is left
    ''' in place. Next it passes its EpdmCommandDefinition children, as EpdmCommandSection items
    ''' under the "EPDM Commands" label, to the generic parser. The base step runs last.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        If Me.Element.Parent IsNot Nothing Then
            Me.Element.Remove()
        End If

        Me.ParseLegacyData(Of EpdmCommandSection)(Me.Element.<cw:EpdmCommandDefinition>, "EPDM Commands", Nothing)

        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' A new Commands element starts with no command children.
        Dim elmt = <cw:Commands/>
        Return elmt
    End Function

End Class

'------------------------------------------------------------------------------
End Namespace
