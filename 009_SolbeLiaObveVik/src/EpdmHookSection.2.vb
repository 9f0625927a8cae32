' Represents one hook definition as properties over its XML element, with settings accessed
' through the base Property and TypedProperty accessors. CommandTypes parses and rewrites the
' EpdmCommandType children of a CommandTypes container. CommandTypeIds and CommandTypeId both
' derive from it, so each read of them parses the XML again. GetParentVaultSection walks up the
' section tree to find the owning vault.
Imports System.Linq
Imports System.ComponentModel
Imports SolbeLia.Library.Common
Imports System.Xml.Linq
Namespace SolbeLia.ObveVik
Public Class EpdmHookSection : Inherits UserDefinedProfileSection

    Public Sub New(ByVal parent As EpdmHooksSection, ByVal serializedSection As SerializedProfileSection)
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
    ''' determines whether to launch this command using this host application sequentially rather than 
    ''' in a new process 
    ''' </summary>
    <Category("GeneralProperties")>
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
    ''' Walks the Parent chain, starting above this section, and returns the nearest ancestor that
    ''' is an EpdmVaultSection. It returns Nothing when the chain ends without one.
    ''' </summary>
    Public Function GetParentVaultSection() As EpdmVaultSection
        Dim s As ProfileSection = Me.Parent
        Do While (s IsNot Nothing)
            If (TypeOf (s) Is EpdmVaultSection) Then
                Return DirectCast(s, EpdmVaultSection)
            End If
            s = s.Parent
        Loop
        Return Nothing
    End Function

    <Category("GeneralProperties")> _
    <IsEditableProperty()> _
    Public Property Description() As String
        Get
            Return Me.Property("Description").Value
        End Get
        Set(ByVal value As String)
            Me.Property("Description").Value = value
        End Set
    End Property

    ''' <summary>
    ''' indicates the activity to activate when this hook event is fired
    ''' </summary>
    <Category("GeneralProperties")>
    <IsActivityReference("EpdmHook")>
    Public Property Activity As ActivitySection
        Get
            Return Me.TypedProperty(Of ActivitySection)("Activity").TypedValue
        End Get
        Set(value As ActivitySection)
            Me.TypedProperty(Of ActivitySection)("Activity").TypedValue = value
        End Set
    End Property

    Public ReadOnly Property CommandTypeIds() As IEnumerable(Of Integer)
        Get
            ' Projects the CommandId of each parsed command type in document order. The projection
            ' is lazy, but it runs over the list already built by the CommandTypes getter.
            Return CommandTypes.Select(Function(ct As EpdmCommandType) ct.CommandId)
        End Get
    End Property

    Public ReadOnly Property CommandTypeId() As Integer
        Get
            ' Gives the CommandId of the first parsed command type, or -1 when there is none. For
            ' example, entries with ids 5 and 9 give 5, and an empty CommandTypes container gives
            ' -1.
            Dim r = CommandTypes.FirstOrDefault()
            If r Is Nothing Then
                Return -1
            End If
            Return r.CommandId
        End Get
    End Property

    Public Property CommandTypes() As IEnumerable(Of EpdmCommandType)
        Get
            Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")
            Dim coll As XName = ns.GetName("CommandTypes")
            Dim child As XElement
            Dim ct As EpdmCommandType
            Dim results As New List(Of EpdmCommandType)
            ' Entries that EpdmCommandType.Parse rejects by returning Nothing are skipped, so the
            ' result can be shorter than the number of EpdmCommandType elements.
            For Each child In Me.Element.Elements(coll).Elements(ns.GetName("EpdmCommandType"))
                ct = EpdmCommandType.Parse(child)
                If ct IsNot Nothing Then
                    results.Add(ct)
                End If
            Next
            Return results
        End Get
        Set(value As IEnumerable(Of EpdmCommandType))
            Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")
            Dim coll As XName = ns.GetName("CommandTypes")
            Dim parentElements = Me.Element.Elements(coll)
            ' Removes every child of every CommandTypes element before writing, so assigning an
            ' empty sequence leaves the list empty.
            parentElements.Elements.Remove()
            For Each ct In value
                ' All entries are added to the first CommandTypes element, which CreateElement
                ' provides. If that element is missing and value is not empty, First throws
                ' InvalidOperationException.
                parentElements.First.Add(ct.ToXml())
            Next
        End Set
    End Property

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

#End Region

    Protected Overrides Function CreateElement() As XElement
        Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")
        Dim flags As XName = ns.GetName("CommandTypes")

        Dim n = New XElement(ns.GetName("EpdmHookDefinition"))
        With n
            ' A new GUID string becomes the unqualified Id, and the empty CommandTypes container
            ' added below gives the CommandTypes setter its target.
            .Add(New XAttribute(XNamespace.Get("").GetName("Id"), Guid.NewGuid.ToString))
            .Add(New XAttribute(XNamespace.Xmlns + "cw", ns))
            .Add(New XElement(flags))
        End With
        Return n
    End Function

End Class
End Namespace
