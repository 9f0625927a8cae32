' Defines a PDF export section of a profile, serialized as a cw:PdfOutput XML element in the
' profile schema namespace imported above. Each setting is read and written by name through the
' base class's Property and TypedProperty accessors. The base class's ExcludeSheets, IncludeSheets
' and ExportSheets overrides are answered from this section's editable sheet-handling properties.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class PdfOutputSection
    Inherits PrintModeDocumentExportSection

    ''' <summary>
    ''' Includes the leading dot, the same as the combined PDF output.
    ''' </summary>
    Public Overrides ReadOnly Property FileExtensionToUse As String
        Get
            Return ".pdf"
        End Get
    End Property

#Region "Constructors"

    Public Sub New()
    End Sub


    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Builds the section around an existing XElement, as opposed to CreateElement, which makes a
    ''' new one.
    ''' </summary>
    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

#End Region

#Region "Create Element"

    Protected Overrides Function CreateElement() As XElement
        ' A fresh GUID is generated on every call, so each newly created element gets a distinct
        ' Id attribute.
        Dim e As XElement = <cw:PdfOutput Id=<%= System.Guid.NewGuid().ToString() %>/>

        Return e
    End Function

#End Region

#Region "Behavior"


    <IsEditableProperty()>
    <PropertyCategory("SheetHandling")>
    Public Property IncludeSheetsFilter As String
        Get
            ' The stored string is returned unchanged, with no validation or normalization of the
            ' filter text.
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

    <IsEditableProperty()>
    <PropertyCategory("SheetHandling")>
    Public Property ExportSheetsSeparately As Boolean
        Get
            ' Read through TypedProperty so the stored value comes back as a Boolean, not the raw
            ' string the two filter properties use.
            Return TypedProperty(Of Boolean)("ExportSheetsSeparately").TypedValue
        End Get
        Set(ByVal value As Boolean)
            TypedProperty(Of Boolean)("ExportSheetsSeparately").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Maps the base class's sheet filters onto this section's editable filter properties.
    ''' </summary>
    Public Overrides ReadOnly Property ExcludeSheets As String
        Get
            Return ExcludeSheetsFilter
        End Get
    End Property

    Public Overrides ReadOnly Property IncludeSheets As String
        Get
            Return IncludeSheetsFilter
        End Get
    End Property

    ''' <summary>
    ''' Unlike DXF output, which always exports sheets, this follows the user's
    ''' ExportSheetsSeparately setting.
    ''' </summary>
    Public Overrides ReadOnly Property ExportSheets As Boolean
        Get
            Return ExportSheetsSeparately
        End Get
    End Property

#End Region

End Class
End Namespace
