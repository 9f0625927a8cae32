''' <summary>
''' A file referenced by a document. IsVirtual tells whether a component of the document uses it,
''' and ConfigurationName is the configuration that component references.
''' </summary>
Public Class DocumentReferenceInfo
    Private ReadOnly _path As String
    Private ReadOnly _isVirtual As Boolean
    Private ReadOnly _configurationName As String

    Public Sub New(ByVal path As String, ByVal isVirtual As Boolean, ByVal configurationName As String)
        _path = path
        _isVirtual = isVirtual
        _configurationName = configurationName
    End Sub

    Public ReadOnly Property Path As String
        Get
            Return _path
        End Get
    End Property

    Public ReadOnly Property IsVirtual As Boolean
        Get
            Return _isVirtual
        End Get
    End Property

    Public ReadOnly Property ConfigurationName As String
        Get
            Return _configurationName
        End Get
    End Property
End Class
