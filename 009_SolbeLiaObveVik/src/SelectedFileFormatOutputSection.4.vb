' An export output whose file format is chosen from the formats that its classification and every
' ancestor classification allow. The chosen format's extension drives three things.
' FileExtensionToUse returns it. ExportSheets turns on for image formats.
' RequiresActivatingDocument turns on for image formats, and for DXF/DWG under a parts
' classification.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.Runner
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class SelectedFileFormatOutputSection
    Inherits PrintModeDocumentExportSection

    Public Overrides ReadOnly Property FileExtensionToUse() As String
      Get
        ' With no format chosen, the extension is empty and neither of the extension checks below
        ' matches.
        Return If(FileFormat Is Nothing, String.Empty, FileFormat.FileExtension)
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
    Public Overrides Function RequiresActivatingDocument() As Boolean
      ' The extension is lowercased first, so ".DXF" matches ".dxf". Image formats always need the
      ' document activated. DXF/DWG need it only when the classification is, or lies under, a
      ' PartsClassificationSection, and all other cases return False.
      Dim ext = FileExtensionToUse.ToLower()
      If (New String() {".jpg", ".png", ".tif"}).Contains(ext) Then
        Return True
      ElseIf (New String() {".dxf", ".dwg"}).Contains(ext) Then
        If Classification Is Nothing Then
          Return False
        Else
          If Classification.FindParentOrSelf(Of PartsClassificationSection)() IsNot Nothing Then
            Return True
          Else
            Return False
          End If
        End If
      End If
      Return False
    End Function
    Public Overrides ReadOnly Property ExportSheets() As Boolean
      Get
        If FileFormat Is Nothing Then
          Return False
        Else
          Dim imageFormats = New String() {".jpg", ".png", ".tif"}
          ' The extension is compared as stored, so this check is case-sensitive, unlike
          ' RequiresActivatingDocument.
          If imageFormats.Contains(FileFormat.FileExtension) Then
            Return True
          Else
            Return False
          End If
        End If
      End Get
    End Property
    <Weight(1)>
    <Category("Behavior")>
    <IsMultipleChoiceProperty()>
    Public Property FileFormat() As FileFormat
      Get
        Return TypedProperty(Of FileFormat)("FileFormat").TypedValue
      End Get
      Set(ByVal value As FileFormat)
        TypedProperty(Of FileFormat)("FileFormat").TypedValue = value
      End Set
    End Property

    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
      If (prop.PropertyInfo.Name = "FileFormat") Then
        ' Nothing goes in first so the list always offers an empty choice, even when no
        ' classification is set.
        Dim formats As New List(Of FileFormat)()
        formats.Add(Nothing)
        If Classification IsNot Nothing Then
          Dim clspath As ClassificationSectionBase = Classification
          ' The loop climbs from the classification through each Parent while that parent is still
          ' a ClassificationSectionBase, adding the formats of every level. Formats repeated on
          ' several levels stay in the list.
          Do
            formats.AddRange(clspath.ValidFileExportFormats())
            clspath = TryCast(clspath.Parent, ClassificationSectionBase)
          Loop While clspath IsNot Nothing
        End If
        ' Ordering uses the format name as the key, with Nothing as the key for the empty entry,
        ' which places that entry ahead of the named formats.
        Return (From ff In formats Order By If(ff Is Nothing, Nothing, ff.Name))
      End If
      Return MyBase.GetPotentialValuesFor(prop)
    End Function
    Protected Overrides Function CreateElement() As XElement
      Return <cw:SelectedFileFormatOutput Id=<%= Guid.NewGuid().ToString() %>/>
    End Function


  End Class
End Namespace
