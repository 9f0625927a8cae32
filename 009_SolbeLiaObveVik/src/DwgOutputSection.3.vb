' Describes a DWG export step in a profile as an XML-backed section under a modes section, built
' on the shared print-mode export base. It fixes the output extension and keeps a sheet-exclusion
' filter as a raw string that the base reads through ExcludeSheets. It always reports per-sheet
' export and decides from the type of its classification whether the document must be activated.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports <xmlns:cw="http://schemas.vendor.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class DwgOutputSection
    Inherits PrintModeDocumentExportSection

    Public Overrides ReadOnly Property FileExtensionToUse As String
      Get
        Return ".dwg"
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


    <IsEditableProperty()>
    <Category("SheetHandling")>
    Public Property ExcludeSheetsFilter As String
      Get
        ' The filter is kept as the raw string value of the named property, with no typed
        ' conversion.
        Return Me.Property("ExcludeSheetsFilter").Value
      End Get
      Set(value As String)
        Me.Property("ExcludeSheetsFilter").Value = value
      End Set
    End Property

    Public Overrides ReadOnly Property ExcludeSheets As String
      Get
        Return Me.ExcludeSheetsFilter
      End Get
    End Property

    ''' <summary>
    ''' DWG export always works per sheet.
    ''' </summary>
    Public Overrides ReadOnly Property ExportSheets As Boolean
      Get
        Return True
      End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
      ' Each newly created element gets a freshly generated Guid as its Id.
      Dim e As XElement = <cw:DwgOutput Id=<%= Guid.NewGuid.ToString() %>/>
      Return e
    End Function


    ''' <summary>
    ''' Activation is needed when the classification's own type is PartsClassificationSection or
    ''' derives from it. Its ancestors are not checked here, unlike the DXF section.
    ''' </summary>
    Public Overrides Function RequiresActivatingDocument() As Boolean
      ' With no classification the answer is False, and the base check is skipped.
      If (Me.Classification Is Nothing) Then
        Return False
      End If

      If (GetType(PartsClassificationSection).IsAssignableFrom(Me.Classification.[GetType])) Then
        Return True
      End If

      ' Classifications of any other type defer to the base class decision.
      Return MyBase.RequiresActivatingDocument()
    End Function

  End Class

End Namespace
