' A document export mode that writes DXF files and stores a sheet include filter as an editable
' profile property. IncludeSheets passes that filter on through the base override, and
' ExportSheets is always true. RequiresActivatingDocument forces activation for classifications
' under a parts classification and otherwise defers to the base rule.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports <xmlns:cw="http://schemas.vendor.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class DxfOutputSection
    Inherits PrintModeDocumentExportSection

    Public Overrides ReadOnly Property FileExtensionToUse As String
      Get
        ' The extension is fixed, unlike the selected-format export, which derives it from its
        ' chosen format.
        Return ".dxf"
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
      Dim e As XElement = <cw:DxfOutput Id=<%= Guid.NewGuid.ToString() %>/>
      Return e
    End Function

    <Category("SheetHandling")>
    <IsEditableProperty()>
    Public Property IncludeSheetsFilter As String
      Get
        Return Me.Property("IncludeSheetsFilter").Value
      End Get
      Set(value As String)
        Me.Property("IncludeSheetsFilter").Value = value
      End Set
    End Property

    ''' <summary>
    ''' Exposes the stored filter text unchanged, so an empty filter reaches the base class as is.
    ''' </summary>
    Public Overrides ReadOnly Property IncludeSheets As String
      Get
        Return Me.IncludeSheetsFilter
      End Get
    End Property

    Public Overrides ReadOnly Property ExportSheets As Boolean
      Get

        Return True
      End Get
    End Property


    Public Overrides Function RequiresActivatingDocument() As Boolean
      ' Without a classification, no activation is needed and the base rule is not consulted.
      If (Me.Classification Is Nothing) Then
        Return False
      End If

      ' Searches the classification's ancestors for a parts classification. A match needs
      ' activation; otherwise the base class decides.
      If (Me.Classification.FindParent(Of PartsClassificationSection)() IsNot Nothing) Then
        Return True
      End If

      Return MyBase.RequiresActivatingDocument()
    End Function


  End Class

End Namespace
