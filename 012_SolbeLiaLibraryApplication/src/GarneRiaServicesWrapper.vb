' Exchanges the credentials held in ServerInfo for an authorization token and attaches that token
' to later requests made through the base HTTP wrapper. LogIn calls GetAuthToken, which turns the
' SecureString username and password into plain strings, sends them through PostJSON to the token
' path and returns the token. LogIn stores that token, and from then on SetRequestHeaders adds it
' to each client. LogOut clears the token so IsLoggedIn reports False. The DataContract classes
' give the JSON field names for the token request and reply.
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security

Namespace SolbeLia.Library.Application
    Public Class GarneRiaServicesWrapper
        Inherits HttpClientWrapper

#Region "Properties"

        Public ReadOnly Property AuthToken As String
            Get
                Return _authToken
            End Get
        End Property
        ''' <summary>
        ''' Stays Nothing until LogIn succeeds; both Nothing and an empty string count as logged
        ''' out.
        ''' </summary>
        Private _authToken As String

#End Region

#Region "IHttpLoginService and HttpClientWrapper"

        Public Overrides Function IsLoggedIn() As Boolean
            Return Not String.IsNullOrEmpty(_authToken)
        End Function

        Public Overrides Function LogIn() As Boolean
            ' GetAuthToken throws rather than return an empty token, so a failed login leaves any
            ' earlier token in place.
            _authToken = GetAuthToken()
            Return Not String.IsNullOrEmpty(_authToken)
        End Function

        Public Overrides Sub LogOut()
            _authToken = Nothing
        End Sub

#End Region

#Region "Authorization"

        Public Sub New(serverInfo As ServerInfo)
            MyBase.New(serverInfo, Nothing)
        End Sub

        Public Function GetAuthToken() As String
            Log.TraceMethod(Reflection.MethodBase.GetCurrentMethod())
            Log.Indent("GetAuthToken")
            ' Both pointers start at Zero so Finally has a defined value to free even if an
            ' earlier step throws.
            Dim paramPtr = System.IntPtr.Zero
            Dim passwordPtr = System.IntPtr.Zero
            Try
                Log.TraceInformation($"Using base address: {ServerInfo.BaseAddress.AbsoluteUri}")
                paramPtr = Marshal.SecureStringToBSTR(ServerInfo.Username)
                passwordPtr = Marshal.SecureStringToBSTR(ServerInfo.Password)
                ' Finally frees only the unmanaged BSTR copies; the managed strings held in req
                ' are not cleared.
                Dim req As New AuthTokenRequest() With {
                    .UserName = Marshal.PtrToStringBSTR(paramPtr),
                    .PassWord = Marshal.PtrToStringBSTR(passwordPtr)
                }

                Dim responseData = PostJSON(Of AuthTokenRequest, AuthTokenResponse)(ServerInfo.TokenPath, req)
                ' The null-conditional also covers a reply with no Data object, so a missing body
                ' and an empty token both raise LoginFailedException.
                If (String.IsNullOrEmpty(responseData.Data?.Token)) Then
                    Throw New LoginFailedException("Login failed: Could not get authorization token.")
                End If
                Return responseData.Data.Token
            Finally
                Marshal.FreeBSTR(paramPtr)
                Marshal.FreeBSTR(passwordPtr)
                Log.Unindent("GetAuthToken")
            End Try
        End Function

        Public Function GetAuthHeaders() As Dictionary(Of String, String)
            Log.TraceMethod(Reflection.MethodBase.GetCurrentMethod())
            Log.Indent("GetAuthHeaders")
            Try
                ' A new token is fetched on every call and is not stored in _authToken, so
                ' IsLoggedIn is unchanged; token "abc" yields the entry "authorization" = "JWT
                ' abc".
                Dim token As String = GetAuthToken()
                Dim headers = New Dictionary(Of String, String)
                Dim value = $"JWT {token}"
                headers.Add("authorization", value)
                Return headers
            Finally
                Log.Unindent("GetAuthHeaders")
            End Try
        End Function

        Protected Overrides Sub SetRequestHeaders(client As HttpClient)
            ' Base headers go on first, and Authorization is added only while a token is held,
            ' formatted by ServerInfo rather than the fixed "JWT " prefix used in GetAuthHeaders.
            MyBase.SetRequestHeaders(client)
            If Not String.IsNullOrEmpty(_authToken) Then
                client.DefaultRequestHeaders.Add("Authorization", ServerInfo.AuthorizationHeader(_authToken))
            End If
        End Sub

#End Region
    End Class


    '''<summary>
    ''' Username and password (raw)
    '''</summary>
    <DataContract(Name:="TokenResult")>
    Public Class AuthTokenRequest
        ''' <summary>
        ''' (Required) 
        ''' </summary>
        <DataMember(Name:="username")>
        Public Property UserName As String

        ''' <summary>
        ''' (Required) 
        ''' </summary>
        <DataMember(Name:="password")>
        Public Property PassWord As String
    End Class

    '''<summary>
    ''' Authorization token
    '''</summary>
    <DataContract(Name:="TokenResult")>
    Public Class AuthTokenResponse
        ''' <summary>
        ''' (Required) 
        ''' </summary>
        <DataMember(Name:="token")>
        Public Property Token As String
    End Class

    ''' <summary>
    ''' TResult Generic response
    ''' </summary>
    ''' <typeparam name="T">TModels.TResult</typeparam>
    Public Class GenericResponse(Of T)
        ''' <summary>
        ''' Content, StatusCode and Headers sit beside the deserialized Data, so callers can inspect
        ''' the raw reply as well.
        ''' </summary>
        Public Property Content() As String
        Public Property Data() As T
        Public Property StatusCode() As HttpStatusCode
        Public Property Headers() As Net.Http.Headers.HttpResponseHeaders
    End Class
#If LIBRARY_APPLICATION_RESPONSE_DATA Then
    ''' <summary>
    ''' Compiled only when LIBRARY_APPLICATION_RESPONSE_DATA is defined; it matches GenericResponse
    ''' except that Headers uses the general HttpHeaders type.
    ''' </summary>
    Public Class ResponseData(Of T)

        Public Property Content As String

        Public Property Data As T

        Public Property StatusCode As HttpStatusCode

        Public Property Headers As HttpHeaders

    End Class
#End If
End Namespace
