Public Class PathOmitRule
    Inherits ComponentOmitRule

    Private _basePath As String = String.Empty

    Public Property BasePath() As String
        Get
            Return _basePath
        End Get
        Set(ByVal value As String)
            _basePath = value
        End Set
    End Property

    ''' <summary>
    ''' This is a prefix test after ToLower against BasePath ending in a separator, so a BasePath
    ''' of "C:\Lib" does not omit "C:\Library\a.prt", and an empty BasePath omits nothing.
    ''' Lower-casing and StartsWith both use the current culture.
    ''' </summary>
    Public Overrides Function Omit(ByVal component As Component) As Boolean
        Dim fileName As String = component.ReferencedDocument.FullPath
        Dim path As String

        fileName = fileName.ToLower()
        path = _basePath.ToLower()
        If path.Length = 0 Then
            Return False
        End If
        If Not path.EndsWith("\") AndAlso Not path.EndsWith("/") Then
            path &= System.IO.Path.DirectorySeparatorChar
        End If

        If fileName.StartsWith(path) Then
            Return True
        End If

        Return False
    End Function

End Class
