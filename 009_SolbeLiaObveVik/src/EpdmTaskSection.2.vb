' Represents one task definition as properties over its XML element, with separate activity
' references for launching and for running the task. Text, Boolean and activity settings go
' through the base Property and TypedProperty accessors by key. MenuFlags reads and rewrites the
' EpdmMenuFlag children of a MenuFlags container. CreateElement builds a new EpdmTaskDefinition
' element with a fresh Id and that empty container, which the MenuFlags setter needs.
Imports System.ComponentModel
Imports SolbeLia.Library.Common
Imports System.Xml.Linq
Namespace SolbeLia.ObveVik
Public Class EpdmTaskSection : Inherits UserDefinedProfileSection

    Public Sub New(ByVal parent As EpdmTasksSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

#Region " Property interface "

    ''' <summary>
    ''' Gets or sets the name of this section.
    ''' </summary>
    <IsEditableProperty()>
    <Category("GeneralProperties")>
    Public Property Name() As String
        Get
            Return Me.Property("Name").Value
        End Get
        Set(ByVal value As String)
            Me.Property("Name").Value = value
        End Set
    End Property

    ''' <summary>
    ''' a simple description of this task
    ''' </summary>
    <Category("GeneralProperties")>
    <IsEditableProperty()>
    Public Property Description As String
        Get
            Return Me.Property("Description").Value
        End Get
        Set(ByVal value As String)
            Me.Property("Description").Value = value
        End Set
    End Property

    ''' <summary>
    ''' the text the command should use on the menu, such as "run EPDM Task..."
    ''' </summary>
    <IsEditableProperty()>
    <Category("GeneralProperties")>
    Public Property MenuString As String
        Get
            Return Me.Property("MenuString").Value
        End Get
        Set(ByVal value As String)
            Me.Property("MenuString").Value = value
        End Set
    End Property

    ''' <summary>
    ''' the status bar help text to display for the command
    ''' </summary>
    <Category("GeneralProperties")>
    <IsEditableProperty()>
    Public Property StatusBarHelp As String
        Get
            Return Me.Property("StatusBarHelp").Value
        End Get
        Set(ByVal value As String)
            Me.Property("StatusBarHelp").Value = value
        End Set
    End Property

    <Category("GeneralProperties")>
    <IsEditableProperty()>
    Public Property HasMenuCommand As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("HasMenuCommand").TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("HasMenuCommand").TypedValue = value
        End Set
    End Property

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' determines whether to launch this task using this host application sequentially rather than 
    ''' in a new process 
    ''' </summary>
    <Category("GeneralProperties")>
    <IsEditableProperty()>
    Public Property RunSynchronously() As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("RunSynchronously").TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("RunSynchronously").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' indicates the activity to activate when the task is launched. The activity should respond to the LaunchTask event.
    ''' </summary>
    <Category("GeneralProperties")>
    <IsActivityReference("EpdmTask")>
    Public Property LaunchActivity As ActivitySection
        Get
            ' The launch and run activities are stored under separate keys, LaunchActivity and
            ' RunActivity, so each can be assigned its own activity section.
            Return Me.TypedProperty(Of ActivitySection)("LaunchActivity").TypedValue
        End Get
        Set(value As ActivitySection)
            Me.TypedProperty(Of ActivitySection)("LaunchActivity").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' indicates the activity to activate when the task is launched. The activity should respond to the RunTask event.
    ''' </summary>
    <Category("GeneralProperties")>
    <IsActivityReference("EpdmTask")>
    Public Property RunActivity As ActivitySection
        Get
            Return Me.TypedProperty(Of ActivitySection)("RunActivity").TypedValue
        End Get
        Set(value As ActivitySection)
            Me.TypedProperty(Of ActivitySection)("RunActivity").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Collects the FlagId of every EpdmMenuFlag under MenuFlags, in document order, keeping
    ''' duplicates. Entries whose attribute is absent or not an integer are dropped, so FlagId
    ''' values "2", "" and "8" yield {2, 8}. The container here is named MenuFlags, unlike the Flags
    ''' used by command sections, and it must match what CreateElement writes.
    ''' </summary>
    Public Property MenuFlags() As IEnumerable(Of Integer)
        Get
            Dim results = New List(Of Integer)
            Dim flagId As Integer
            For Each flag In Element.Elements(XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").GetName("MenuFlags")).Elements(XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").GetName("EpdmMenuFlag"))
                If Integer.TryParse(flag.@FlagId, flagId) Then
                    results.Add(flagId)
                End If
            Next
            ' The list is built fresh on each read. Changing it does not touch the XML, so changes
            ' must be assigned back through the setter.
            Return results
        End Get
        Set(value As IEnumerable(Of Integer))
            Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")
            Dim parentElements As IEnumerable(Of XElement) = Element.Elements(ns.GetName("MenuFlags"))
            ' Removes all children of every MenuFlags element, including any that are not
            ' EpdmMenuFlag entries, so the new value fully replaces the old one.
            parentElements.Elements.Remove()
            Dim child As XElement
            For Each v As Integer In value
                child = New XElement(ns.GetName("EpdmMenuFlag"))
                child.Add(New XAttribute(XNamespace.Get("").GetName("FlagId"), v))
                ' Each flag declares the cw prefix for the profile namespace on itself, matching
                ' the declaration that CreateElement places on the task root.
                child.Add(New XAttribute(XNamespace.Xmlns + "cw", ns))
                ' Every flag goes into the first MenuFlags element. With a value that is not empty
                ' and no such element, First throws InvalidOperationException.
                parentElements.First.Add(child)
            Next
        End Set
    End Property

#End Region

#Region " Construction "

    Protected Overrides Function CreateElement() As XElement
        Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")
        Dim flags As XName = ns.GetName("MenuFlags")

        Dim n = New XElement(ns.GetName("EpdmTaskDefinition"))
        With n
            ' The Id is an unqualified attribute holding a new GUID string, so each task created
            ' here gets its own identifier.
            .Add(New XAttribute(XNamespace.Get("").GetName("Id"), Guid.NewGuid.ToString))
            .Add(New XAttribute(XNamespace.Xmlns + "cw", ns))
            ' This empty MenuFlags container is the element that the MenuFlags setter later fills.
            .Add(New XElement(flags))
        End With

        Return n

    End Function


#End Region

End Class
End Namespace
