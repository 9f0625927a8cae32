' Defines the profile section for an output that combines PDFs. Its settings are kept as named
' properties on a backing XML element, read and written through the base class's Property and
' TypedProperty lookups. The name strings used here must therefore match the names stored in the
' element. IsSourceValid reads IncludedPdfOutputs, a semicolon-separated list of ids, to decide
' whether a given PDF output feeds this combination. An empty list admits every PDF output.
Imports System.IO
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class CombinedPdfOutputSection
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
    ' Each call builds a new element whose Id attribute is a fresh Guid string, so two newly
    ' created sections do not share an Id.
    Return <cw:CombinedPdfOutput Id=<%= Guid.NewGuid.ToString %>/>
  End Function

  Public Function IsSourceValid(outputType As PdfOutputSection) As Boolean
    Dim strSource = Me.IncludedPdfOutputs
    ' A missing list is treated as empty text so that Split can run instead of failing on Nothing.
    If strSource Is Nothing Then strSource = String.Empty

    ' Empty entries are dropped, so "a;;b;" yields two ids and ";" alone yields none. Entries are
    ' not trimmed, so " b" stays distinct from "b".
    Dim ids As List(Of String) = (From x In strSource.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                                  Select x
                                  ).ToList

    ' No listed ids means no restriction: any PDF output counts as a valid source.
    If ids.Count = 0 Then Return True

    ' The match is exact and case-sensitive against the output's Id. For example, the list "a;b"
    ' accepts Id "b" but not "B".
    Return ids.Contains(outputType.Id)
  End Function

  <PropertyCategory("Behavior")>
  <IsEditableProperty()>
  Public Property ExecutablePath As String
    Get
      Return Me.[Property]("ExecutablePath").Value
    End Get
    Set(value As String)
      Me.[Property]("ExecutablePath").Value = value
    End Set
  End Property

  <PropertyCategory("Behavior")>
  <IsEditableProperty()>
  Public Property PurgeSourceDocuments As Boolean
    Get
      Return Me.TypedProperty(Of Boolean)("PurgeSourceDocuments").TypedValue
    End Get
    Set(value As Boolean)
      Me.TypedProperty(Of Boolean)("PurgeSourceDocuments").TypedValue = value
    End Set
  End Property

  <PropertyCategory("Behavior")>
  <IsEditableProperty()>
  Public Property CombineOrder As PdfCombineOrder
    Get
      Return Me.TypedProperty(Of PdfCombineOrder)("CombineOrder").TypedValue
    End Get
    Set(value As PdfCombineOrder)
      Me.TypedProperty(Of PdfCombineOrder)("CombineOrder").TypedValue = value
    End Set
  End Property

  <PropertyCategory("Behavior")>
  <IsEditableProperty()>
  Public Property IncludedPdfOutputs As String
    Get
      Return Me.[Property]("IncludedPdfOutputs").Value
    End Get
    Set(value As String)
      Me.[Property]("IncludedPdfOutputs").Value = value
    End Set
  End Property

End Class
End Namespace
