' Describes a DXF output in the profile, built on DwgDxfOutputSectionBase. It fixes the extension
' to .dxf, creates a cw:DxfOutput element with a new GUID Id, and keeps include and exclude sheet
' filter strings as stored, editable properties. The base class's IncludeSheets, ExcludeSheets and
' ExportSheets hooks are overridden to read those stored filters and to export sheets
' unconditionally. RequiresActivatingDocument decides activation from the attached Classification
' before deferring to the base class.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class DxfOutputSection
    Inherits DwgDxfOutputSectionBase

#Region "Constructors"

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)

    End Sub

    Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)

    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)

    End Sub

    Public Sub New()
        MyBase.New
    End Sub

#End Region

#Region "Overrides"

    Public Overrides ReadOnly Property FileExtensionToUse As String
        Get
            Return ".dxf"
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        Dim e As XElement = <cw:DxfOutput Id=<%= System.Guid.NewGuid().ToString() %>/>

        Return e
    End Function

#End Region

#Region "Exclude Sheets"

    <IsEditableProperty()>
    <PropertyCategory("SheetHandling")>
    Public Property IncludeSheetsFilter As String
        Get
            Return [Property]("IncludeSheetsFilter").Value
        End Get
        Set(value As String)
            [Property]("IncludeSheetsFilter").Value = value
        End Set
    End Property

    <IsEditableProperty()>
    <PropertyCategory("SheetHandling")>
    Public Property ExcludeSheetsFilter As String
        Get
            Return [Property]("ExcludeSheetsFilter").Value
        End Get
        Set(value As String)
            [Property]("ExcludeSheetsFilter").Value = value
        End Set
    End Property

    ''' <summary>
    ''' The base-class hook reads the editable stored filter, so a value set on IncludeSheetsFilter
    ''' is what consumers of IncludeSheets see.
    ''' </summary>
    Public Overrides ReadOnly Property IncludeSheets As String
        Get
            Return IncludeSheetsFilter
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as IncludeSheets: the read-only hook mirrors the stored ExcludeSheetsFilter
    ''' value.
    ''' </summary>
    Public Overrides ReadOnly Property ExcludeSheets As String
        Get
            Return ExcludeSheetsFilter
        End Get
    End Property

    ''' <summary>
    ''' Fixed to True; unlike the filters, this setting has no stored property and cannot be changed
    ''' from the profile.
    ''' </summary>
    Public Overrides ReadOnly Property ExportSheets As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region "Activation"

    Public Overrides Function RequiresActivatingDocument() As Boolean
        'dxf files don't need activation if we only values from the list
        If Classification Is Nothing Then Return False
        ' A classification that has a PartsClassificationSection ancestor forces activation. The
        ' "Is Nothing = False" form simply means such a parent was found.
        If Classification.FindParent(Of PartsClassificationSection) Is Nothing = False Then Return True

        ' Any other classification leaves the decision to the base class.
        Return MyBase.RequiresActivatingDocument()
    End Function

#End Region

End Class
End Namespace
