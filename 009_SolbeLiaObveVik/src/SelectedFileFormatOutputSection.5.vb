' A document export mode whose output format is chosen from a list. Its file extension, whether
' sheets are exported and whether the document must be activated all follow from the chosen
' FileFormat. The format choices are gathered from the classification and each of its
' classification ancestors.
Imports System.Xml.Linq
Imports System.ComponentModel
Imports <xmlns:cw="http://schemas.vendor.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class SelectedFileFormatOutputSection
    Inherits PrintModeDocumentExportSection

    Public Overrides ReadOnly Property FileExtensionToUse As String
      Get
        Dim fmt = Me.FileFormat
        ' With no format chosen, the extension is empty, which RequiresActivatingDocument treats
        ' as needing no activation.
        If (fmt Is Nothing) Then
          Return String.Empty
        End If
        Return fmt.FileExtension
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

    Public Overrides Function RequiresActivatingDocument() As Boolean
      ' The extension is lower-cased before matching. Image formats always need activation, while
      ' DXF and DWG need it only when the classification is or sits under a parts classification.
      Select Case Me.FileExtensionToUse.ToLower()

        Case ".jpg", ".png", ".tif"
          Return True

        Case ".dxf", ".dwg"
          If (Me.Classification Is Nothing) Then
            Return False
          End If

          If (Me.Classification.FindParentOrSelf(Of PartsClassificationSection)() IsNot Nothing) Then
            Return True
          End If

          Return False

        Case Else
          Return False

      End Select
    End Function

    Public Overrides ReadOnly Property ExportSheets As Boolean
      Get
        Dim ff = Me.FileFormat
        If (ff Is Nothing) Then
          Return False
        End If

        Dim imageExt = {".jpg", ".png", ".tif"}
        ' Only the three image extensions export sheets, and no format at all exports none.
        If (imageExt.Contains(ff.FileExtension)) Then
          Return True
        End If

        Return False
      End Get
    End Property

    <IsMultipleChoiceProperty()>
    <Category("Behavior")>
    <Weight(1)>
    Public Property FileFormat As FileFormat
      Get
        Return Me.TypedProperty(Of FileFormat)("FileFormat").TypedValue
      End Get
      Set(value As FileFormat)
        Me.TypedProperty(Of FileFormat)("FileFormat").TypedValue = value
      End Set
    End Property


    Friend Overrides Function GetPotentialValuesFor(ByVal prop As ProfileSectionProperty) As IEnumerable(Of Object)
      If (prop.PropertyInfo.Name = NameOf(FileFormat)) Then
        Dim formats = New List(Of FileFormat)()
        ' Nothing is listed first so the format can be cleared.
        formats.Add(Nothing)
        If (Me.Classification IsNot Nothing) Then
          Dim cs = Me.Classification
          ' Walks from the classification up through its parent classification sections, adding
          ' each level's valid formats, so a format valid at several levels appears once per
          ' level. The walk stops at the first parent that is not a classification section.
          Do
            formats.AddRange(cs.ValidFileExportFormats())
            cs = TryCast(cs.Parent, ClassificationSectionBase)
          Loop While (cs IsNot Nothing)
        End If

        ' Sorts by name, and the Nothing entry's Nothing key sorts before any name.
        Return formats.OrderBy(Function(ff) If((ff Is Nothing), Nothing, ff.Name))
      End If

      Return MyBase.GetPotentialValuesFor(prop)
    End Function

    Protected Overrides Function CreateElement() As XElement
      Dim e As XElement = <cw:SelectedFileFormatOutput Id=<%= Guid.NewGuid.ToString() %>/>
      Return e
    End Function

  End Class

End Namespace
