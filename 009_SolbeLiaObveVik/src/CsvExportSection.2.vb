' Export section for CSV output that stores an IncludeHeaders flag and a Delimiter string. It
' creates a CsvExport element with a fresh string Id and the cw declaration, and reports ".csv" as
' its default extension. Unlike the user-interface sections, its XElement constructor is Public.
Imports System.ComponentModel
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

Public Class CsvExportSection
    Inherits ExportSection

    Public Sub New(parent As TableExportsSection, serializedSection As SerializedProfileSection)
        MyBase.new(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        'for internal use only
    End Sub

    <IsEditableProperty>
    <Category( "Behavior" )>
    Public Property IncludeHeaders As Boolean
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("IncludeHeaders").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of Boolean)("IncludeHeaders").TypedValue
        End Get
    End Property

    <IsEditableProperty>
    <Category("Behavior")>
    Public Property Delimiter As String
        Set(value As String)
            Me.Property("Delimiter").Value = value
        End Set
        Get
            Return Me.Property("Delimiter").Value
        End Get
    End Property


    Protected Overrides Function CreateElement() As XElement
        Return New XElement(
            XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").GetName("CsvExport"),
            New XAttribute(
            XNamespace.Get("").GetName("Id"),
             Guid.NewGuid().ToString),
            New XAttribute(
            XNamespace.Xmlns.GetName("cw"),
            "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"))
    End Function

    ''' <summary>
    ''' Fixed, including the leading dot; unlike XmlExportSection, the user cannot change it.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultFileExtension As String
        Get
            Return ".csv"
        End Get
    End Property
End Class


End Namespace
