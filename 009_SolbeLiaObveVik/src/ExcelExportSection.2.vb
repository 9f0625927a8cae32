' Export section with no settings of its own: it creates an ExcelExport element with a fresh
' string Id and the cw declaration.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

Public Class ExcelExportSection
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

    Protected Overrides Function CreateElement() As XElement
        Return New XElement(
            XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").GetName("ExcelExport"),
            New XAttribute(
            XNamespace.Get("").GetName("Id"),
             Guid.NewGuid().ToString),
            New XAttribute(
            XNamespace.Xmlns.GetName("cw"),
            "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"))
    End Function

    ''' <summary>
    ''' Constant with a leading dot, in the same form CsvExportSection uses.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultFileExtension As String
        Get
            Return ".xlsx"
        End Get
    End Property
End Class


End Namespace
