' Holds the connection settings for an HTTP API server: credentials as SecureString, a base
' address and a request timeout. It also supplies overridable relative paths and the format of the
' authorization header. Derived types such as ActivationServerInfo add further endpoint paths.
Imports System.Security

Public Class ServerInfo

    Private _Username As SecureString
    Private _Password As SecureString
    Private _BaseAddress As Uri
    ''' <summary>
    ''' The constructor assigns nothing, so this stays TimeSpan.Zero and the other fields stay
    ''' Nothing until they are set.
    ''' </summary>
    Private _RequestTimeout As TimeSpan

    Public Sub New()
    End Sub

    Public Property Username() As SecureString
        Get
            Return _Username
        End Get
        Set
            _Username = value
        End Set
    End Property

    Public Property Password() As SecureString
        Get
            Return _Password
        End Get
        Set
            _Password = value
        End Set
    End Property

    Public Property BaseAddress() As Uri
        Get
            Return _BaseAddress
        End Get
        Set
            _BaseAddress = value
        End Set
    End Property

    Public Property RequestTimeout() As TimeSpan
        Get
            Return _RequestTimeout
        End Get
        Set
            _RequestTimeout = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the path to the token API.
    ''' </summary>
    Public Overridable ReadOnly Property TokenPath As String
        Get
            Return "api/token-auth/"
        End Get
    End Property

    Public Overridable ReadOnly Property PathPrefix As String
        Get
            ' This is empty here; derived classes can override it to supply a prefix.
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Gets a sting that can be used as the request's <c>Authorization</c> header.
    ''' </summary>
    ''' <param name="authToken">
    ''' The server-generated API token.
    ''' </param> 
    <Clonable>
    Default Public Overridable ReadOnly Property AuthorizationHeader(authToken As String) As String
        Get
            ' For the token abc the value is "JWT abc". A Nothing token gives "JWT " because
            ' String.Format renders a null argument as empty.
            Return String.Format("JWT {0}", authToken)
        End Get
    End Property

End Class
