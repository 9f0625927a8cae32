' Defines the DWG export output, a print-mode document export that uses the .dwg extension. It
' always reports sheet export as on and takes its excluded sheets from the editable
' ExcludeSheetsFilter. It does not override IncludeSheets, so sheet inclusion follows the base
' class. RequiresActivatingDocument adds a classification rule before deferring to the base.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class DwgOutputSection
  Inherits PrintModeDocumentExportSection

  ''' <summary>
  ''' The default/primary file extension to use for the output type.
  ''' </summary>
  Public Overrides ReadOnly Property FileExtensionToUse() As String
    Get
      Return ".dwg"
    End Get
  End Property

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
  End Sub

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

  Public Overrides ReadOnly Property ExcludeSheets As String
    Get
      Return Me.ExcludeSheetsFilter
    End Get
  End Property

  Public Overrides ReadOnly Property ExportSheets As Boolean
    Get
      ' Fixed to True; unlike the PDF output, there is no setting here to turn sheet export off.
      Return True
    End Get
  End Property


  Protected Overrides Function CreateElement() As XElement
    Return <cw:DwgOutput Id=<%= Guid.NewGuid.ToString %>/>
  End Function

  Public Overrides Function RequiresActivatingDocument() As Boolean
    ' With no classification the answer is False, and the base rule is never consulted.
    If Classification Is Nothing Then Return False

    ' Tests the type of the classification itself, accepting PartsClassificationSection or any
    ' subclass. The DXF output instead searches the classification's parents.
    If GetType(PartsClassificationSection).IsAssignableFrom(Me.Classification.GetType) Then Return True

    Return MyBase.RequiresActivatingDocument
  End Function

End Class
End Namespace
