' Defines the DXF export output, a print-mode document export that uses the .dxf extension and
' always exports sheets. Its IncludeSheets and ExcludeSheets overrides hand the base class the two
' editable filter strings unchanged. It can be built under a generic parent or a ModesSection, and
' both constructors pass straight to the base. RequiresActivatingDocument forces activation when
' the classification sits under a parts classification.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class DxfOutputSection
  Inherits PrintModeDocumentExportSection

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  ''' <summary>
  ''' The default/primary file extension to use for the output type.
  ''' </summary>
  Public Overrides ReadOnly Property FileExtensionToUse() As String
    Get
      Return ".dxf"
    End Get
  End Property

  Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Return <cw:DxfOutput Id=<%= Guid.NewGuid.ToString %>/>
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

  Public Overrides ReadOnly Property IncludeSheets As String
    Get
      Return Me.IncludeSheetsFilter
    End Get
  End Property

  Public Overrides ReadOnly Property ExcludeSheets As String
    Get
      Return Me.ExcludeSheetsFilter
    End Get
  End Property

  Public Overrides ReadOnly Property ExportSheets As Boolean
    Get
      ' Always True; no user setting controls sheet export for this output.
      Return True
    End Get
  End Property

  Public Overrides Function RequiresActivatingDocument() As Boolean
    ' Without a classification the result is False, and the inherited rule is skipped.
    If Classification Is Nothing Then Return False

    ' Looks for a PartsClassificationSection among the classification's parents through
    ' FindParent; any match forces document activation.
    Dim parts = Classification.FindParent(Of PartsClassificationSection)()
    If parts IsNot Nothing Then Return True

    ' When no parts classification is found, the inherited rule decides.
    Return MyBase.RequiresActivatingDocument
  End Function
End Class
End Namespace
