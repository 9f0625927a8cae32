' Defines an export section for Excel output that has no settings of its own beyond what
' ExportSection provides. It contributes only its XML element name and the ".xlsx" default
' extension.
Imports System.ComponentModel
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
Public Class ExcelExportSection
    Inherits ExportSection

    Public Sub New(parent As TableExportsSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    Protected Overrides Function CreateElement() As XElement
        ' The new element gets a fresh GUID string Id in the profile schema namespace.
        Return <cw:ExcelExport Id=<%= Guid.NewGuid.ToString %>
                                    xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
               </cw:ExcelExport>
    End Function

    Public Overrides ReadOnly Property DefaultFileExtension As String
        Get
            Return ".xlsx"
        End Get
    End Property

End Class
End Namespace
