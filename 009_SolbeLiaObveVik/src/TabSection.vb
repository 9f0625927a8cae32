' Models one tab of a tab control, carrying a header and built under a TabsSection. During legacy
' conversion each cw:GroupBox child becomes a GroupBoxSection, and that class's own conversion
' handles cw:Variable children. Tabs therefore sit between the tab control and the group boxes.
' New tabs get a cw:TabItem element with a fresh GUID Id.
Imports SolbeLia.Library.Common
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class TabSection
    Inherits UserInterfaceElementSection

#Region "Constructors"
    '----------------------------------------------------------------------------------------------------------------------------
    Public Sub New(ByVal parent As TabsSection, ByVal child As SerializedProfileSection)
        MyBase.New(parent, child)
    End Sub

    '----------------------------------------------------------------------------------------------------------------------------
    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    '----------------------------------------------------------------------------------------------------------------------------
    Public Sub New()
    End Sub

#End Region

#Region "Overrides"
    '----------------------------------------------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
        Get
            ' Fixed at False, so each tab counts as a user-defined section.
            Return False
        End Get
    End Property

    '----------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Header for the tab.
    ''' </summary>
    <IsEditableProperty>
    Public Property Header() As String
        Get
            ' Stored under the literal key "Header"; the legacy title and ToString below both read
            ' it through this property.
            Return [Property]("Header").Value
        End Get

        Set(ByVal value As String)
            [Property]("Header").Value = value
        End Set
    End Property
#End Region

#Region "Public Methods"
    '----------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Creates an XElement to hold this section
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
        ' A new GUID is made per call. TabItem is also the element name that TabsSection looks for
        ' when converting legacy tabs.
        Return <cw:TabItem Id=<%= System.Guid.NewGuid().ToString() %>/>
    End Function

    '--------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Converts legacy data into this section
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        ' The title comes from Header: a tab headed "General" gives "General Contents". Children
        ' are converted before the base class's conversion runs.
        ParseLegacyData(Of GroupBoxSection)(Element.<cw:GroupBox>, String.Format("{0} Contents", Header), Nothing)
        MyBase.ParseLegacyData()
    End Sub

    '--------------------------------------------------------------------------------------------------------------------------
    Public Overrides Function ToString() As String
        ' Expects a UserInterfaceSection ancestor. Like GroupBoxSection.ToString, "?" stands in
        ' when there is none. Example: "Main / Tab General".
        Dim uiParent = FindParent(Of UserInterfaceSection)()
        Return String.Format("{0} / Tab {1}", If(uiParent Is Nothing, "?", uiParent.Name), Header)
    End Function

#End Region
End Class
End Namespace
