' Defines the PDF export output, a print-mode document export that uses the .pdf extension. It
' keeps editable include and exclude sheet filters and an ExportSheetsSeparately switch. These
' reach the base class through the IncludeSheets, ExcludeSheets and ExportSheets overrides.
' CombinedPdfOutputSection.IsSourceValid checks this type's Id against its list of included
' outputs.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class PdfOutputSection
  Inherits PrintModeDocumentExportSection

  ''' <summary>
  ''' The default/primary file extension to use for the output type.
  ''' </summary>
  Public Overrides ReadOnly Property FileExtensionToUse() As String
    Get
      Return ".pdf"
    End Get
  End Property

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
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Return <cw:PdfOutput Id=<%= Guid.NewGuid.ToString %>/>
  End Function

  <PropertyCategory("SheetHandling")>
  <IsEditableProperty()>
  Public Property IncludeSheetsFilter As String
    Get
      Return Me.[Property]("IncludeSheetsFilter").Value
    End Get
    Set(value As String)
      Me.[Property]("IncludeSheetsFilter").Value = value
    End Set
  End Property

  <PropertyCategory("SheetHandling")>
  <IsEditableProperty()>
  Public Property ExcludeSheetsFilter As String
    Get
      Return Me.[Property]("ExcludeSheetsFilter").Value
    End Get
    Set(value As String)
      Me.[Property]("ExcludeSheetsFilter").Value = value
    End Set
  End Property

  <PropertyCategory("SheetHandling")>
  <IsEditableProperty()>
  Public Property ExportSheetsSeparately As Boolean
    Get
      Return Me.TypedProperty(Of Boolean)("ExportSheetsSeparately").TypedValue
    End Get
    Set(value As Boolean)
      Me.TypedProperty(Of Boolean)("ExportSheetsSeparately").TypedValue = value
    End Set
  End Property

  Public Overrides ReadOnly Property ExcludeSheets As String
    Get
      Return Me.ExcludeSheetsFilter
    End Get
  End Property

  Public Overrides ReadOnly Property IncludeSheets As String
    Get
      Return Me.IncludeSheetsFilter
    End Get
  End Property

  Public Overrides ReadOnly Property ExportSheets As Boolean
    Get
      ' Unlike the DWG and DXF outputs, sheet export here is a user choice. With
      ' ExportSheetsSeparately off, the base class sees ExportSheets as False.
      Return ExportSheetsSeparately
    End Get
  End Property

End Class
End Namespace
