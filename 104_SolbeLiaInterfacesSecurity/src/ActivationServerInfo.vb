''' <summary>
''' Adds the licence API paths to the base address, request timeout and authorization header
''' inherited from ServerInfo. Every path here is built from literals.
''' </summary>
Public Class ActivationServerInfo
    Inherits ServerInfo

    ''' <summary>
    ''' Gets the path to the API that activates a license.
    ''' </summary>
    <Clonable>
    Public ReadOnly Property LicenseActivatePath As String
        Get
            Return "api/licenses/activate/"
        End Get
    End Property

    ''' <summary>
    ''' Gets the path to the API that releases/de-activates a license.
    ''' </summary>
    <Clonable>
    Public ReadOnly Property LicenseReleasePath As String
        Get
            Return "api/licenses/release/"
        End Get
    End Property

    ''' <summary>
    ''' Gets the path to the API that provides information about a license file.
    ''' </summary>
    <Clonable>
    Default Public ReadOnly Property LicenseFileStatusPath(fileKey As String) As String
        Get
            ' This is the default property, so info(key) resolves here. For a fileKey of "abc"
            ' it returns "api/licenses/files/abc/status/". The key is inserted as given,
            ' without escaping.
            Return String.Format("api/licenses/files/{0}/status/", fileKey)
        End Get
    End Property

    ''' <summary>
    ''' Gets the path to the API that provides a license file.
    ''' </summary>
    Public ReadOnly Property LicenseFileDownloadPath(fileKey As String) As String
        Get
            ' This path starts with a slash, unlike the others. When it is combined with a
            ' base Uri, a leading slash resolves from the host root rather than from the base
            ' path.
            Return String.Format("/licenses/download/{0}/", fileKey)
        End Get
    End Property

End Class
