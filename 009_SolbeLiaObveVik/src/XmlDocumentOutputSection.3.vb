Imports System.ComponentModel

Namespace SolbeLia.ObveVik
''' <summary>
''' Export that writes an XML document, optionally transformed by a stylesheet, using an item table
''' view.
''' </summary>
Public Class XmlDocumentOutputSection
    Inherits ExportOutputSection

    Public Overrides ReadOnly Property FileExtensionToUse As String
        Get
            ' The extension is passed through unchanged, so an unset FileExtension gives an unset
            ' extension here.
            Return Me.FileExtension
        End Get
    End Property

    ''' <summary>
    ''' Creates a new instance of a <see cref="XmlDocumentOutputSection"/>.
    ''' </summary>
    ''' <param name="parent">The parent profile section un which this section will reside.</param>
    ''' <param name="serializedSection">The serialized section that was to be imported, or <c>Nothing</c> when creating a new instance.</param>
    Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Creates a new instance of a <see cref="XmlDocumentOutputSection"/>.
    ''' </summary>
    ''' <param name="e">The serialized section contained in an <see cref="System.Xml.Linq.XElement"/> that is to be imported.</param>
    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The file extension to use when generating the output. This is only used as a suggestion.
    ''' </summary>
    <Category("PostProcessing")>
    <IsEditableProperty>
    Public Property FileExtension As String
        Get
            ' Stored exactly as entered. No leading dot is added or checked.
            Return Me.[Property](NameOf(FileExtension)).Value
        End Get
        Set(value As String)
            Me.[Property](NameOf(FileExtension)).Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a stylesheet that will be used to produce a custom output document from XML.
    ''' </summary>
    <IsEditableProperty>
    <Category("PostProcessing")>
    Public Property StylesheetFileName As String
        Get
            ' Only the file name is stored. Whether the file exists is not checked here.
            Return Me.[Property](NameOf(StylesheetFileName)).Value
        End Get
        Set(value As String)
            Me.[Property](NameOf(StylesheetFileName)).Value = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether an export shou'd include mass properties.
    ''' </summary>
    <IsEditableProperty>
    <Category("Behavior")>
    Public Property IncludeMassProperties As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)(NameOf(IncludeMassProperties)).TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)(NameOf(IncludeMassProperties)).TypedValue = value
        End Set
    End Property


    ''' <summary>
    ''' Indicates whether only the top-level item should be exported.
    ''' </summary>
    <IsEditableProperty>
    <Category("Behavior")>
    Public Property ExportTopLevelOnly As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)(NameOf(ExportTopLevelOnly)).TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)(NameOf(ExportTopLevelOnly)).TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the <see cref="ItemTableSection"/> that the export will use.
    ''' </summary>
    ''' <seealso cref="ItemTableSection"/>
    <IsProfileSectionReference>
    <Category("Behavior")>
    Public Property ExportUsingTableView As ItemTableSection
        Get
            ' Holds a reference to another profile section, not a copy of it.
            Return Me.TypedProperty(Of ItemTableSection)(NameOf(ExportUsingTableView)).TypedValue
        End Get
        Set(value As ItemTableSection)
            Me.TypedProperty(Of ItemTableSection)(NameOf(ExportUsingTableView)).TypedValue = value
        End Set
    End Property

    ''' <inheritdoc/>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' Each call writes a new Guid as Id.
        Return New System.Xml.Linq.XElement(XName.Get("XmlDocumentOutput", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"),
                                                    New System.Xml.Linq.XAttribute(XName.Get("Id").LocalName, Guid.NewGuid.ToString),
                                                    New System.Xml.Linq.XAttribute(System.Xml.Linq.XNamespace.Xmlns + "cw", XName.Get("XmlDocumentOutput", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").NamespaceName))
    End Function

End Class
End Namespace
