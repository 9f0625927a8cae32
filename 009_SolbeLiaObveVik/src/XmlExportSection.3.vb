' Defines an export section for XML output. It stores a user-chosen file extension and stylesheet
' file name under PostProcessing, and indentation, mass-property and schema options under
' Behavior. Unlike the CSV and Excel exports, its default file extension comes from the
' FileExtension property, not a fixed value.
Imports System.ComponentModel
Imports System.Xml.Linq

Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik
Partial Public Class XmlExportSection
    Inherits ExportSection


    Public Sub New()
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New(parent As TableExportsSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' The extension is free text; no leading dot or format is enforced here.
    ''' </summary>
    <Category("PostProcessing")>
    <IsEditableProperty>
    Public Property FileExtension As String
        Get
            Return Me.Property("FileExtension").Value
        End Get
        Set(value As String)
            Me.Property("FileExtension").Value = value
        End Set
    End Property
    ''' <summary>
    ''' Only the file name text is stored; nothing here checks that the file exists.
    ''' </summary>
    <Category("PostProcessing")>
    <IsEditableProperty>
    Public Property StylesheetFileName As String
        Get
            Return Me.Property("StylesheetFileName").Value
        End Get
        Set(value As String)
            Me.Property("StylesheetFileName").Value = value
        End Set
    End Property

    <Category("Behavior")>
    <IsEditableProperty>
    Public Property IndentElements As Boolean
        Get
            Return TypedProperty(Of Boolean)("IndentElements").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IndentElements").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <Category("Behavior")>
    Public Property IncludeMassProperties As Boolean
        Get
            Return TypedProperty(Of Boolean)("IncludeMassProperties").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IncludeMassProperties").TypedValue = value
        End Set
    End Property


    <Category("Behavior")>
    <IsEditableProperty>
    Public Property Schema As XmlExportSchema
        Get
            ' Schema is stored and read back as an XmlExportSchema value rather than raw text.
            Return TypedProperty(Of XmlExportSchema)("Schema").TypedValue
        End Get
        Set(value As XmlExportSchema)
            TypedProperty(Of XmlExportSchema)("Schema").TypedValue = value
        End Set
    End Property

    Public Overrides ReadOnly Property DefaultFileExtension As String
        Get
            ' Whatever the user enters in FileExtension, including an empty value, becomes the
            ' default extension.
            Return Me.FileExtension
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        ' The new element gets a fresh GUID string Id in the profile schema namespace.
        Return <cw:XmlExport Id=<%= Guid.NewGuid.ToString %>
                                    xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
               </cw:XmlExport>
    End Function

End Class
End Namespace
