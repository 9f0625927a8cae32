' Describes an output section where the user picks a FileFormat. The chosen format's extension
' decides the file extension, whether sheets are exported and whether the document must be
' activated. The format choices come from the classification and all of its
' ClassificationSectionBase ancestors, with Nothing always offered first.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class SelectedFileFormatOutputSection
        Inherits PrintModeDocumentExportSection

#Region "Constructors"

        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()

        End Sub

#End Region

#Region "Properties"

        <IsMultipleChoiceProperty(), PropertyCategory("Behavior"), Weight(1)>
        Public Property FileFormat As FileFormat
            Get
                Return Me.TypedProperty(Of FileFormat)("FileFormat").TypedValue
            End Get
            Set(value As FileFormat)
                Me.TypedProperty(Of FileFormat)("FileFormat").TypedValue = value
            End Set
        End Property

        Public Overrides ReadOnly Property FileExtensionToUse() As String
            Get
                Dim ff = Me.FileFormat
                ' With no format chosen the extension is empty, and RequiresActivatingDocument
                ' then falls through to False.
                Return If(ff Is Nothing, String.Empty, ff.FileExtension)
            End Get
        End Property

#End Region

#Region "Potential Values"

        Friend Overrides Function GetPotentialValuesFor(ByVal prop As ProfileSectionProperty) As System.Collections.Generic.IEnumerable(Of Object)
            If prop.PropertyInfo.Name = "FileFormat" Then
                ' Formats are gathered from ClassificationForExportFormats and then from each
                ' parent, until a parent is not a ClassificationSectionBase. Duplicates found at
                ' different levels are not removed.
                Dim lst As New List(Of FileFormat)
                lst.Add(Nothing)
                If Classification IsNot Nothing Then
                    Dim c As ClassificationSectionBase = Classification.ClassificationForExportFormats
                    Do
                        lst.AddRange(c.ValidFileExportFormats)
                        c = TryCast(c.Parent, ClassificationSectionBase)
                    Loop Until c Is Nothing
                End If
                ' Ordering is by Name. The Nothing entry has a Nothing key, which the default
                ' string comparer sorts first.
                Return lst.OrderBy(Function(ff) If(ff Is Nothing, Nothing, ff.Name))
            End If
            Return MyBase.GetPotentialValuesFor(prop)
        End Function

#End Region

#Region "Overrides"

        Protected Overrides Function CreateElement() As XElement
            Dim e = <cw:SelectedFileFormatOutput Id=<%= Guid.NewGuid.ToString %>/>
            Return e
        End Function

        Public Overrides Function RequiresActivatingDocument() As Boolean
            ' The extension is lowercased, so ".PNG" also matches the image case.
            Select Case FileExtensionToUse.ToLower
                Case ".jpg", ".png", ".tif" 'Export uses the monitor view. If document is too small Bitmap.Save() fails on insufficient memory.
                    Return True
                Case ".dxf", ".dwg"
                    If Classification Is Nothing Then Return False
                    ' DXF and DWG need activation only when the classification, or one of its
                    ' parents, is a PartsClassificationSection.
                    If Classification.FindParentOrSelf(Of PartsClassificationSection)() IsNot Nothing Then Return True
                    Return False
            End Select
            Return False
        End Function

        Public Overrides ReadOnly Property ExportSheets() As Boolean
            Get
                Dim ff = Me.FileFormat
                If ff Is Nothing Then Return False
                ' This comparison is case-sensitive, unlike RequiresActivatingDocument, which
                ' lowercases the extension first.
                Select Case ff.FileExtension
                    Case ".jpg", ".png", ".tif"
                        Return True
                End Select
                Return False
            End Get
        End Property

#End Region

    End Class
End Namespace
