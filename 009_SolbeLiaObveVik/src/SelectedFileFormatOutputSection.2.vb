' Works out the output file extension from the chosen FileFormat and uses it to decide whether the
' document must be activated and whether sheets are exported. FileExtensionToUse returns an empty
' string when no format is set, so the checks that depend on it just fall through to False. The
' formats offered for FileFormat come from the section's Classification and each of its ancestor
' classifications, with a blank choice first. CreateElement gives each new section its own
' PrintMode-style element with a fresh Guid Id.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' Provides a class that controls printing of a Drawing section based upon the selected file format.
''' </summary>
Public Class SelectedFileFormatOutputSection
    Inherits SolbeLia.ObveVik.PrintModeDocumentExportSection

    ''' <summary>
    ''' gets the proper file extension to use when exporting.
    ''' </summary>
    ''' <value>
    ''' The file extension to use.
    ''' </value>
    Public Overrides ReadOnly Property FileExtensionToUse As String
        Get
            Dim fmt = Me.FileFormat
            ' A missing format gives an empty string instead of Nothing, so
            ' RequiresActivatingDocument can call ToLower on the result without a null check.
            If fmt Is Nothing Then
                Return String.Empty
            End If

            Return fmt.FileExtension
        End Get
    End Property


    ''' <summary>
    ''' Creates a new section
    ''' </summary>
    ''' <param name="parent">The parent.</param>
    ''' <param name="serializedSection">The serialized section.</param>
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Initializes a new section.
    ''' </summary>
    ''' <param name="e"></param>
    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Creates a new section with no parent.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Overrides Function RequiresActivatingDocument() As Boolean
        ' Lowercasing lets ".PNG" or ".Tif" match the cases below.
        Dim sExt = Me.FileExtensionToUse.ToLower
        Select Case sExt
            Case ".jpg", ".png", ".tif"
                Return True
            ' DXF and DWG only need activation when the classification is, or sits under, a
            ' PartsClassificationSection; with no classification the answer is False.
            Case ".dxf", ".dwg"
                If Me.Classification Is Nothing Then Return False
                If Me.Classification.FindParentOrSelf(Of PartsClassificationSection) IsNot Nothing Then
                    Return True
                Else
                    Return False
                End If
            Case Else
                Return False
        End Select
    End Function

    Public Overrides ReadOnly Property ExportSheets As Boolean
        Get
            Dim fmt As FileFormat = Me.FileFormat
            If fmt Is Nothing Then Return False
            ' This match is exact, so an extension stored as ".PNG" gives False here even though
            ' RequiresActivatingDocument returns True for it.
            Select Case fmt.FileExtension
                Case ".jpg", ".png", ".tif"
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    <Weight(1)>
    <PropertyCategory("Behavior")>
    <IsMultipleChoiceProperty()>
    Public Property FileFormat As FileFormat
        Get
            Return TypedProperty(Of FileFormat)("FileFormat").TypedValue
        End Get
        Set(value As FileFormat)
            TypedProperty(Of FileFormat)("FileFormat").TypedValue = value
        End Set
    End Property

    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        Select Case prop.PropertyInfo.Name
            Case "FileFormat"
                Dim list As New List(Of FileFormat)
                list.Add(Nothing)
                ' This walks up through Parent for as long as it is a ClassificationSectionBase,
                ' adding each level's formats, so a format listed at two levels appears twice.
                If Me.Classification IsNot Nothing Then
                    Dim parCls = Me.Classification
                    Do
                        list.AddRange(parCls.ValidFileExportFormats)
                        parCls = TryCast(parCls.Parent, ClassificationSectionBase)
                    Loop Until parCls Is Nothing
                End If
                ' The blank entry sorts by a Nothing key, which the default string ordering puts
                ' ahead of every named format.
                Return list.OrderBy(Function(ff) If(ff Is Nothing, Nothing, ff.Name))
            Case Else
                Return MyBase.GetPotentialValuesFor(prop)
        End Select

    End Function


    Protected Overrides Function CreateElement() As XElement
        Return <cw:SelectedFileFormatOutput Id=<%= Guid.NewGuid().ToString() %>/>
    End Function

End Class
End Namespace
