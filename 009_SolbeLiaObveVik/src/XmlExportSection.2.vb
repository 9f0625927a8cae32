' Export section for XML output whose user-editable FileExtension also serves as
' DefaultFileExtension. It stores a stylesheet file name and extension under PostProcessing. Under
' Behavior, it stores IndentElements and IncludeMassProperties flags and a Schema choice of the
' nested XmlExportSchema type, all through named XML properties.
Imports System.ComponentModel
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik


Partial Public Class XmlExportSection
    Inherits ExportSection

    Public Sub New(ByVal parent As TableExportsSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.new(parent, serializedSection)

    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        'for internal use only
    End Sub

    <Category("PostProcessing"), IsEditableProperty()>
    Public Property FileExtension As String
        Set(value As String)
            Me.Property("FileExtension").Value = value
        End Set
        Get
            Return Me.Property("FileExtension").Value
        End Get
    End Property

    <Category("PostProcessing"), IsEditableProperty()>
    Public Property StylesheetFileName As String
        Set(value As String)
            Me.Property("StylesheetFileName").Value = value
        End Set
        Get
            Return Me.Property("StylesheetFileName").Value
        End Get
    End Property

    <Category("Behavior"), IsEditableProperty>
    Public Property IndentElements As Boolean
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("IndentElements").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of Boolean)("IndentElements").TypedValue
        End Get
    End Property

    <Category("Behavior"), IsEditableProperty()>
    Public Property IncludeMassProperties As Boolean
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("IncludeMassProperties").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of Boolean)("IncludeMassProperties").TypedValue
        End Get
    End Property

    <Category("Behavior"), IsEditableProperty()>
    Public Property Schema As XmlExportSchema
        Set(value As XmlExportSchema)
            Me.TypedProperty(Of XmlExportSchema)("Schema").TypedValue = value
        End Set
        Get
            ' The getter names the type XmlExportSection.XmlExportSchema while the setter uses the
            ' short name; both refer to the same nested type.
            Return Me.TypedProperty(Of XmlExportSection.XmlExportSchema)("Schema").TypedValue
        End Get
    End Property

    ''' <summary>
    ''' Returns whatever FileExtension holds. Unlike the CSV and Excel sections, the value is
    ''' neither fixed nor guaranteed to start with a dot, and an unset property passes straight
    ''' through.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultFileExtension As String
        Get
            Return Me.FileExtension
        End Get
    End Property

    ''' <summary>
    ''' Same shape as the other export elements: an XmlExport element in the profile namespace, with
    ''' a fresh string Id and the cw declaration.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
        Return New XElement(
            XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").GetName("XmlExport"),
            New XAttribute(
            XNamespace.Get("").GetName("Id"),
             Guid.NewGuid().ToString),
            New XAttribute(
            XNamespace.Xmlns.GetName("cw"),
            "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"))
    End Function
End Class


End Namespace
