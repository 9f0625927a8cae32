Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' Provides a class that controls the building of an XML document exporting model information.
''' </summary>
Public Class XmlDocumentOutputSection
    Inherits SolbeLia.ObveVik.ExportOutputSection

    ''' <summary>
    ''' gets the proper file extension to use when exporting.
    ''' </summary>
    ''' <value>
    ''' The file extension to use.
    ''' </value>
    Public Overrides ReadOnly Property FileExtensionToUse As String
        Get
            ' The extension is taken as entered in FileExtension, with no fallback when it is
            ' empty.
            Return Me.FileExtension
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
    ''' This overload lets the section be created with a ModesSection as its parent.
    ''' </summary>
    Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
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

    <IsEditableProperty()>
    <PropertyCategory("PostProcessing")>
    Public Property FileExtension As String
        Get
            Return [Property]("FileExtension").Value
        End Get
        Set(value As String)
            [Property]("FileExtension").Value = value
        End Set
    End Property

    ''' <summary>
    ''' This is stored as a plain file name string, and nothing here checks that the file exists.
    ''' </summary>
    <IsEditableProperty()>
    <PropertyCategory("PostProcessing")>
    Public Property StylesheetFileName As String
        Get
            Return [Property]("StylesheetFileName").Value
        End Get
        Set(value As String)
            [Property]("StylesheetFileName").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets whether the export should include mass properties on reported parts and profiles.
    ''' </summary>
    ''' <value>The mass properties.</value>
    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property IncludeMassProperties As Boolean
        Get
            Return TypedProperty(Of Boolean)("IncludeMassProperties").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IncludeMassProperties").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets whether the export should stop once top-level parts for a model have been exported.
    ''' </summary>
    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property ExportTopLevelOnly As Boolean
        Get
            Return TypedProperty(Of Boolean)("ExportTopLevelOnly").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("ExportTopLevelOnly").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' When specified, this item source is used to determine the table schema to use during export
    ''' </summary>
    ''' <value>The export using table view.</value>
    <PropertyCategory("Behavior")>
    <IsProfileSectionReference()>
    Public Property ExportUsingTableView As ItemTableSection
        Get
            Return TypedProperty(Of ItemTableSection)("ExportUsingTableView").TypedValue
        End Get
        Set(value As ItemTableSection)
            TypedProperty(Of ItemTableSection)("ExportUsingTableView").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' The separator is kept as a string rather than a single character, so an empty or
    ''' multi-character value is stored as entered.
    ''' </summary>
    <IsEditableProperty()>
    <PropertyCategory("NumberFormat")>
    Public Property DecimalSeparator As String
        Get
            Return [Property]("DecimalSeparator").Value
        End Get
        Set(value As String)
            [Property]("DecimalSeparator").Value = value
        End Set
    End Property


    ''' <summary>
    ''' Each new section gets a fresh GUID Id under the XmlDocumentOutput element name.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
        Return <cw:XmlDocumentOutput Id=<%= Guid.NewGuid().ToString() %>/>
    End Function

End Class
End Namespace
