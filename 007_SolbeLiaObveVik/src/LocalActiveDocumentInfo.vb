' Holds a document's path and type, fixed at construction, and exposes them with a derived title
' through read-only IDocumentInfo members.
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
Public Class LocalActiveDocumentInfo
    Implements IDocumentInfo

#Region "Fields"
    Private _path As String
    Private _title As String
    Private _type As DocumentType
#End Region

#Region "Constructor"
    Friend Sub New(path As String, type As DocumentType)
        _path = path
        ' The title is the file-name part of the path, so C:\Docs\plan.dwg gives plan.dwg, while a
        ' path ending in a separator gives an empty title.
        _title = System.IO.Path.GetFileName(_path)
        _type = type
    End Sub
#End Region


#Region "Properties"
#Region "Document Path"
    Public ReadOnly Property Path As String Implements IDocumentInfo.Path
        Get
            Return _path
        End Get
    End Property

#End Region

#Region "Document Title"
    Public ReadOnly Property Title As String Implements IDocumentInfo.Title
        Get
            Return _title
        End Get
    End Property
#End Region

#Region "Document Type"
    Public ReadOnly Property Type As DocumentType Implements IDocumentInfo.Type
        Get
            Return _type
        End Get
    End Property
#End Region
#End Region

End Class
End Namespace
