' Configures an export output that writes documents in a file format chosen by the user and stored
' as a typed profile property. The chosen format sets the file extension, whether sheets are
' exported and whether the document must be activated first. The formats offered for selection are
' gathered from this section's classification and every classification above it. CreateElement
' builds the XML element for a new section, giving it a fresh Id.
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.Cad.Exports

Namespace SolbeLia.ObveVik
''' <summary>
''' Defines which custom file formats we should export to for this profile.
''' </summary>
Public Class SelectedFileFormatOutputSection
    Inherits PrintModeDocumentExportSection

    Public Overrides ReadOnly Property FileExtensionToUse As String
        Get
            Dim fileFmt = Me.FileFormat
            ' With no format chosen this yields an empty string rather than Nothing, so extension
            ' checks simply find no match.
            If fileFmt Is Nothing Then Return String.Empty
            Return fileFmt.FileExtension
        End Get
    End Property

    Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function RequiresActivatingDocument() As Boolean
        ' The lowercased extension decides the result. Raster images always need activation, while
        ' ".dxf"/".dwg" need it only under a parts classification; for example ".DWG" with a parts
        ' classification gives True. Anything else, including the empty extension, gives False.
        Select Case FileExtensionToUse.ToLower
            Case ".jpg", ".png", ".tif"
                Return True
            Case ".dxf", ".dwg"
                If Me.Classification Is Nothing Then
                    Return False
                End If
                Dim partClass = Me.Classification.FindParentOrSelf(Of PartsClassificationSection)()
                If partClass IsNot Nothing Then
                    Return True
                End If
                Return False
        End Select
        Return False
    End Function

    Public Overrides ReadOnly Property ExportSheets As Boolean
        Get
            Dim fileFmt = Me.FileFormat
            If fileFmt Is Nothing Then Return False
            ' This comparison is case-sensitive, unlike RequiresActivatingDocument, so ".PNG"
            ' gives False here.
            Select Case fileFmt.FileExtension
                Case ".jpg", ".png", ".tif"
                    Return True
            End Select
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Defines which custom file format we should export to.
    ''' </summary>
    <Category("Behavior")>
    <IsMultipleChoiceProperty>
    <Weight(1)>
    Public Property FileFormat As FileFormat
        Get
            Return Me.TypedProperty(Of FileFormat)(NameOf(FileFormat)).TypedValue
        End Get
        Set(value As FileFormat)
            Me.TypedProperty(Of FileFormat)(NameOf(FileFormat)).TypedValue = value
        End Set
    End Property


    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        Select Case prop.PropertyInfo.Name
            Case NameOf(FileFormat)
                'Get all file formats that are valid in this mode
                Dim l As New List(Of FileFormat)
                ' The leading Nothing entry offers a "no format" choice; OrderBy on ff?.Name keeps
                ' it first, because a null key sorts before any name.
                l.Add(Nothing)
                If Me.Classification IsNot Nothing Then
                    Dim currentClass As ClassificationSectionBase = Me.Classification
                    ' Walks from the section's classification up through each parent that is a
                    ' ClassificationSectionBase, adding each level's formats, and stops at the
                    ' first parent of another type. Formats repeated across levels are all kept.
                    Do
                        l.AddRange(currentClass.ValidFileExportFormats)
                        currentClass = TryCast(currentClass.Parent, ClassificationSectionBase)
                    Loop While currentClass IsNot Nothing
                End If
                Return l.OrderBy(Function(ff) ff?.Name)
            Case Else
                Return MyBase.GetPotentialValuesFor(prop)
        End Select
    End Function

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Return New System.Xml.Linq.XElement(XName.Get("SelectedFileFormatOutput", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"),
                                                New System.Xml.Linq.XAttribute(XName.Get("Id").LocalName, Guid.NewGuid.ToString),
                                                New System.Xml.Linq.XAttribute(System.Xml.Linq.XNamespace.Xmlns + "cw", XName.Get("SelectedFileFormatOutput", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").NamespaceName))
    End Function

End Class
End Namespace
