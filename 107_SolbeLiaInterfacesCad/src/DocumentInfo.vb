Public Class DocumentInfo
    Implements IDocumentInfo

    Private ReadOnly _path As String
    Private ReadOnly _title As String
    Private ReadOnly _type As DocumentType

    Public Sub New(ByVal path As String, ByVal title As String, ByVal type As DocumentType)
        _path = path
        _title = title
        _type = type
    End Sub

    Public ReadOnly Property Path As String Implements IDocumentInfo.Path
        Get
            Return _path
        End Get
    End Property

    Public ReadOnly Property Title As String Implements IDocumentInfo.Title
        Get
            Return _title
        End Get
    End Property

    Public ReadOnly Property Type As DocumentType Implements IDocumentInfo.Type
        Get
            Return _type
        End Get
    End Property
End Class
