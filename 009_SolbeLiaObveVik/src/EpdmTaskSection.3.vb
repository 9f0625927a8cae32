' Maps an EPDM task definition, and the Tasks list that holds such definitions, onto XML profile
' elements. Text settings, Boolean switches and two activity references go through the named
' properties of the base section; the references are one for launching the task and one for
' running it. Values that are Boolean or ActivitySection use the typed accessor. Menu flags are
' stored separately as EpdmMenuFlag children of a MenuFlags element, which CreateElement adds to
' each new definition along with a fresh GUID Id. EpdmTasksSection creates the empty Tasks element
' and, for legacy data, detaches its element and passes the EpdmTaskDefinition children to the
' generic parser before the base step runs.
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports System.Linq
Imports <xmlns:cw="http://www.solbelia.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
'------------------------------------------------------------------------------

''' <summary>
''' Represents a menu command, toolbar command, and task that can be run within the EPDM client.
''' </summary>
Public Class EpdmTaskSection
    Inherits UserDefinedProfileSection

#Region "constructors"

    ''' <summary>
    ''' Used when a task is created under a given Tasks collection from a serialized section. Both
    ''' arguments go straight to the base constructor.
    ''' </summary>
    Public Sub New(ByVal parent As EpdmTasksSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

#End Region 'constructors

#Region "Profile Properties"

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

    ''' <summary>
    ''' Stored as a typed Boolean property, so the getter returns True or False rather than text.
    ''' </summary>
    <CategoryAttribute("General Properties")>
    <IsEditableProperty()>
    Public Property HasMenuCommand As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("HasMenuCommand").TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("HasMenuCommand").TypedValue = value
        End Set
    End Property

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

#End Region 'Profile properties

#Region "Profile Children"

    ''' <summary>
    ''' Both activity references carry the same "EpdmTask" reference kind. They are stored under
    ''' separate property names, so each holds its own activity.
    ''' </summary>
    <CategoryAttribute("General Properties")>
    <IsActivityReference("EpdmTask")>
    Public Property LaunchActivity As ActivitySection
        Get
            Return Me.TypedProperty(Of ActivitySection)("LaunchActivity").TypedValue
        End Get
        Set(value As ActivitySection)
            Me.TypedProperty(Of ActivitySection)("LaunchActivity").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from LaunchActivity, so setting one leaves the other unchanged.
    ''' </summary>
    <IsActivityReference("EpdmTask")>
    <CategoryAttribute("General Properties")>
    Public Property RunActivity As ActivitySection
        Get
            Return Me.TypedProperty(Of ActivitySection)("RunActivity").TypedValue
        End Get
        Set(value As ActivitySection)
            Me.TypedProperty(Of ActivitySection)("RunActivity").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as elements under MenuFlags rather than as a named profile property, and exposed
    ''' without editing or category attributes.
    ''' </summary>
    Public Property MenuFlags As IEnumerable(Of Integer)
        Get
            ' A new list is built on every read, so changing the returned collection does not
            ' touch the XML.
            Dim flagList As New List(Of Integer)

            Dim flagId As Integer
            For Each flagElement In Me.Element.<cw:MenuFlags>.<cw:EpdmMenuFlag>
                If Integer.TryParse(flagElement.@FlagId, flagId) Then
                    flagList.Add(flagId)
                End If
            Next
            Return flagList
        End Get
        Set(value As IEnumerable(Of Integer))
            Dim flagsElements = Me.Element.<cw:MenuFlags>
            flagsElements.Elements().Remove()
            For Each id In value
                ' Needs at least one MenuFlags element, which CreateElement supplies. If there are
                ' several, new flags all go to the first one.
                Dim flagsElement = flagsElements.First()
                Dim flagElement = <cw:EpdmMenuFlag FlagId=<%= id %>/>
                flagsElement.Add(flagElement)
            Next
        End Set
    End Property

#End Region 'Profile Children

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' A fresh GUID gives each new task its own Id. The empty MenuFlags child is where the
        ' MenuFlags setter writes.
        Dim e = <cw:EpdmTaskDefinition Id=<%= Guid.NewGuid.ToString %>>
                    <cw:MenuFlags/>
                </cw:EpdmTaskDefinition>
        Return e
    End Function

End Class

'------------------------------------------------------------------------------

''' <summary>
''' Serves as the collection of all menu commands, toolbar commands, and tasks
''' </summary>
Public Class EpdmTasksSection
    Inherits BuiltinProfileSection

#Region "constructors"

    Friend Sub New()
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

#End Region 'constructors

    ''' <summary>
    ''' First detaches the Tasks element from any parent, then passes its EpdmTaskDefinition
    ''' children, as EpdmTaskSection items under the "EPDM Tasks" label, to the generic parser. The
    ''' base step runs last.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        If Me.Element.Parent IsNot Nothing Then
            Me.Element.Remove()
        End If

        Me.ParseLegacyData(Of EpdmTaskSection)(Me.Element.<cw:EpdmTaskDefinition>, "EPDM Tasks", Nothing)

        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' A new Tasks element starts with no task children.
        Dim elmt = <cw:Tasks/>
        Return elmt
    End Function

End Class

'------------------------------------------------------------------------------
End Namespace
