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
    ''' This is a plain prefix test after ToLower, so a BasePath of "C:\Lib" also omits
    ''' "C:\Library\a.prt". Lower-casing and StartsWith both use the current culture.
    ''' </summary>
    Public Overrides Function Omit(ByVal component As Component) As Boolean
        Dim fileName As String = component.ReferencedDocument.FullPath
        Dim path As String

        fileName = fileName.ToLower()
        path = _basePath.ToLower()

        If fileName.StartsWith(path) Then
            Return True
        End If

        Return False
    End Function

End Class
