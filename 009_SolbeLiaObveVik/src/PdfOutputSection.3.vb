' Describes a PDF export step in a profile, built on the shared print-mode export base. It fixes
' the .pdf extension and stores a sheet-exclusion filter and a per-sheet export flag. It maps
' these onto the ExcludeSheets and ExportSheets overrides.
Imports System.ComponentModel
Imports SolbeLia.Library.Xml
Imports System.Xml.Linq
Imports <xmlns:cw="http://schemas.vendor.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class PdfOutputSection
    Inherits PrintModeDocumentExportSection

    Public Overrides ReadOnly Property FileExtensionToUse As String
      Get
        Return ".pdf"
      End Get
    End Property


    Public Sub New(ByVal parent As ModesSection, ByVal serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
      MyBase.New()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      ' Each newly created element gets a freshly generated Guid as its Id.
      Dim e As XElement = <cw:PdfOutput Id=<%= Guid.NewGuid.ToString() %>/>
      Return e
    End Function


    <Category("SheetHandling")>
    <IsEditableProperty()>
    Public Property ExcludeSheetsFilter As String
      Get
        ' The filter is kept as the raw string value of the named property.
        Return Me.Property("ExcludeSheetsFilter").Value
      End Get
      Set(value As String)
        Me.Property("ExcludeSheetsFilter").Value = value
      End Set
    End Property

    <IsEditableProperty()>
    <Category("SheetHandling")>
    Public Property ExportSheetsSeparately As Boolean
      Get
        ' The flag is stored as a typed Boolean, unlike the filter, which is read as a raw string.
        Return Me.TypedProperty(Of Boolean)("ExportSheetsSeparately").TypedValue
      End Get
      Set(value As Boolean)
        Me.TypedProperty(Of Boolean)("ExportSheetsSeparately").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' The base class reads the sheet filter through this override.
    ''' </summary>
    Public Overrides ReadOnly Property ExcludeSheets As String
      Get
        Return Me.ExcludeSheetsFilter
      End Get
    End Property

    ''' <summary>
    ''' Sheets are exported one by one only when ExportSheetsSeparately is set. DXF and DWG always
    ''' export sheets.
    ''' </summary>
    Public Overrides ReadOnly Property ExportSheets As Boolean
      Get
        ' For example, with ExportSheetsSeparately left False, ExportSheets reports False to the
        ' base.
        Return Me.ExportSheetsSeparately
      End Get
    End Property

  End Class

End Namespace
