' Defines an export section for delimited text output. It stores whether a header row is written
' and which delimiter separates fields, both as properties on its XML element. It reports ".csv"
' as its default file extension and creates its element with a fresh GUID Id.
Imports System.ComponentModel
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
Public Class CsvExportSection
    Inherits ExportSection

    Public Sub New(parent As TableExportsSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    <IsEditableProperty>
    <Category("Behavior")>
    Public Property IncludeHeaders As Boolean
        Get
            Return TypedProperty(Of Boolean)("IncludeHeaders").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IncludeHeaders").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' The delimiter is stored as plain string text rather than a typed value, so nothing here
    ''' limits it to a single character.
    ''' </summary>
    <Category("Behavior")>
    <IsEditableProperty>
    Public Property Delimiter As String
        Get
            Return Me.Property("Delimiter").Value
        End Get
        Set(value As String)
            Me.Property("Delimiter").Value = value
        End Set
    End Property

    ''' <summary>
    ''' The value is fixed, unlike XmlExportSection, where the extension comes from a user-editable
    ''' property.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultFileExtension As String
        Get
            Return ".csv"
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        Return <cw:CsvExport Id=<%= Guid.NewGuid.ToString %>
                                    xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
               </cw:CsvExport>
    End Function

End Class
End Namespace
