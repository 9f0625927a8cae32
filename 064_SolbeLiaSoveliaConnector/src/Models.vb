' Defines the data contracts exchanged with a REST service and the route strings used to reach it.
' Each contract maps its properties to lowercase wire names through DataMember, so a property name
' in code can differ from the name sent or read, as FieldName does with "name". Responses are
' layered: ResponseBase carries the HTTP code and message, and GenericResponse(Of T) adds server
' error details and a result object whose "dto" member holds the payload of type T.
' SoveliaServerInfo overrides the prefix and token route of ServerInfo and adds relative routes
' for user, schema, business object, language and file calls. The upload route also gets a
' tick-based query parameter from AppendTimeStamp.
Imports System.Runtime.Serialization
Imports SolbeLia.Interfaces.Application
#Region "BusinessObject"

<DataContract>
Public Class TypeField
    <DataMember(Name:="name")>
    Public Property Name As String
    <DataMember(Name:="basket")>
    Public Property Basket As Integer
    <DataMember(Name:="order")>
    Public Property Order As Integer
End Class

<DataContract>
Public Class DependancyValues
    <DataMember(Name:="name")>
    Public Property FieldName As String
    <DataMember(Name:="values")>
    Public Property Values As String()
End Class

<DataContract>
Public Class Resource
    <DataMember(Name:="key")>
    Public Property Key As String
    <DataMember(Name:="value")>
    Public Property Value As String
End Class

<DataContract>
Public Class ParsedResources
    <DataMember(Name:="resources")>
    Public Property Resources As Resource()
    ''' <summary>
    ''' Returns an empty dictionary when the resources array was absent, so callers can look up keys
    ''' without a null check. Otherwise each Resource becomes one entry keyed by Key. ToDictionary
    ''' throws if two resources share a key or a key is Nothing, so the list must hold distinct,
    ''' non-null keys.
    ''' </summary>
    Public Function ToDict() As IDictionary(Of String, String)
        If Resources Is Nothing Then
            Return New Dictionary(Of String, String)()
        End If
        Return Resources.ToDictionary(Function(r) r.Key, Function(r) r.Value)
    End Function
End Class

#End Region


Public Class SoveliaServerInfo
    Inherits ServerInfo
    Public Overrides ReadOnly Property PathPrefix As String
        Get
            Return "auric/api/rest/"
        End Get
    End Property
    Public Overrides ReadOnly Property TokenPath As String
        Get
            Return "user/login"
        End Get
    End Property
    ''' <summary>
    ''' Check Connection
    ''' </summary>
    Public ReadOnly Property PingPath As String
        Get
            Return "user/ping"
        End Get
    End Property
    ''' <summary>
    ''' Authentication / Login with username and password
    ''' </summary>
    Public ReadOnly Property UserLoginPath As String
        Get
            Return "user/login"
        End Get
    End Property
    Public ReadOnly Property UserLogoutPath As String
        Get
            Return "user/logout"
        End Get
    End Property
    ''' <summary>
    ''' Returns the same route string as PingPath, just as TokenPath and UserLoginPath return the
    ''' same login route.
    ''' </summary>
    Public ReadOnly Property UserPingPath As String
        Get
            Return "user/ping"
        End Get
    End Property
    Public ReadOnly Property SchemaPath As String
        Get
            Return "search/schema"
        End Get
    End Property
    Public ReadOnly Property PreparePath As String
        Get
            Return "businessobject/prepare"
        End Get
    End Property
    Public ReadOnly Property CreateNewPath As String
        Get
            Return "businessobject/new"
        End Get
    End Property
    Public ReadOnly Property GetObjectPath As String
        Get
            Return "businessobject/search"
        End Get
    End Property
    Public ReadOnly Property CheckOutObjectPath As String
        Get
            Return "businessobject/checkout"
        End Get
    End Property
    Public ReadOnly Property UpdateObjectPath As String
        Get
            Return "businessobject/replace"
        End Get
    End Property
    Public ReadOnly Property LanguagesPath As String
        Get
            Return "language/list"
        End Get
    End Property
    ''' <summary>
    ''' Default property, so indexing an instance with a language name, such as info("English"),
    ''' yields "language/resource?langname=English". The name is placed into the query string as
    ''' given, without encoding.
    ''' </summary>
    Default Public ReadOnly Property ResourcePath(languageName As String) As String
        Get
            Return String.Format("language/resource?langname={0}", languageName)
        End Get
    End Property
    ''' <summary>
    ''' The target name becomes a path segment, and replace=true already starts the query, so
    ''' AppendTimeStamp joins its parameter with "&amp;". For example, "report" gives
    ''' "file/upload/report?replace=true&amp;_=" followed by the current tick count.
    ''' </summary>
    Public ReadOnly Property UploadFilePath([to] As String) As String
        Get
            Return AppendTimeStamp(String.Format("file/upload/{0}?replace=true", [to]))
        End Get
    End Property
    ''' <summary>
    ''' Adds an "_" query parameter holding DateTime.Now.Ticks. It uses "?" when the path has no
    ''' query yet and "&amp;" when it already contains one. Because ticks are counted in
    ''' 100-nanosecond units, calls made at different moments produce different URLs.
    ''' </summary>
    Public Shared Function AppendTimeStamp(path As String) As String
        If path.Contains("?") Then
            Return String.Format("{0}&_={1}", path, DateTime.Now.Ticks)
        Else
            Return String.Format("{0}?_={1}", path, DateTime.Now.Ticks)
        End If
    End Function
End Class


#Region "User"

<DataContract>
Public Class LoginRequest
    <DataMember(Name:="username")>
    Public Property UserName As String
    <DataMember(Name:="password")>
    Public Property PassWord As String
End Class

<DataContract>
Public Class ResponseBase
    <DataMember(Name:="httpCode")>
    Public Property HttpCode As Integer
    <DataMember(Name:="message")>
    Public Property Message As String
End Class


<DataContract>
Public Class GenericResponse(Of T)
    Inherits ResponseBase
    ''' <summary>
    ''' These members are not marked IsRequired, so a reply that omits them leaves Nothing or 0
    ''' rather than failing deserialization.
    ''' </summary>
    <DataMember(Name:="serverErrorMessage")>
    Public Property ServerErrorMessage As String
    <DataMember(Name:="serverErrorCode")>
    Public Property ServerErrorCode As Integer
    <DataMember(Name:="serverStackTrace")>
    Public Property ServerStackTrace As String
    <DataMember(Name:="serverReceipt")>
    Public Property ServerReceipt As String
    <DataMember(Name:="result")>
    Public Property Result As GenericResult(Of T)

End Class

<DataContract>
Public Class GenericResult(Of T)
    <DataMember(Name:="dto")>
    Public Property Result As T
End Class

''' <summary>
''' LoginResponse and PingResponse both inherit GenericResponse(Of LoginDetails), so a ping reply is
''' read with the same payload shape as a login reply.
''' </summary>
<DataContract>
Public Class LoginResponse
    Inherits GenericResponse(Of LoginDetails)
End Class

<DataContract>
Public Class LoginDetails

    <DataMember(Name:="licenseType")>
    Public Property LicenseType As String
    <DataMember(Name:="schemaCounter")>
    Public Property SchemaCounter As Integer
    <DataMember(Name:="databaseName")>
    Public Property DatabaseName As String
    <DataMember(Name:="user")>
    Public Property User As SoveliaUser
    <DataMember(Name:="roles")>
    Public Property Roles As String()
    <DataMember(Name:="groups")>
    Public Property Groups As String()
    <DataMember(Name:="preferences")>
    Public Property Preferences As Preference()
    <DataMember(Name:="devices")>
    Public Property Devices As Device()
    ''' <summary>
    ''' Not a DataMember, so it is computed on read rather than serialized. Returns the value of the
    ''' first preference whose Name equals "Language", or Nothing when the preferences array is
    ''' absent or no entry matches.
    ''' </summary>
    Public ReadOnly Property Language As String
        Get
            If Me.Preferences Is Nothing Then Return Nothing
            Dim p As Preference = Preferences.FirstOrDefault(Function(f) f.Name = "Language")
            If p Is Nothing Then Return Nothing
            Return p.Value
        End Get
    End Property
End Class

<DataContract>
Public Class Device
    <DataMember(Name:="own")>
    Public Property Own As Boolean
    <DataMember(Name:="issued")>
    Public Property Issued As String
    <DataMember(Name:="lastOwned")>
    Public Property LastOwned As String
    <DataMember(Name:="ip")>
    Public Property IP As String
    <DataMember(Name:="continent")>
    Public Property Continent As String
    <DataMember(Name:="country")>
    Public Property Country As String
    <DataMember(Name:="city")>
    Public Property City As String
    <DataMember(Name:="sso")>
    Public Property SSO As Boolean
    <DataMember(Name:="id")>
    Public Property ID As Integer
    <DataMember(Name:="appType")>
    Public Property AppType As String
    <DataMember(Name:="deviceType")>
    Public Property DeviceType As String

End Class

<DataContract>
Public Class Preference
    <DataMember(Name:="name")>
    Public Property Name As String
    <DataMember(Name:="value")>
    Public Property Value As String
End Class

''' <summary>
''' Declares no members, so the request carries no data; PingRequest and SchemaRequest have the same
''' empty form.
''' </summary>
<DataContract>
Public Class LogoutRequest
End Class

<DataContract>
Public Class LogoutResponse
    Inherits ResponseBase
End Class


<DataContract>
Public Class PingRequest
End Class

<DataContract>
Public Class SchemaRequest
End Class

<DataContract>
Public Class PingResponse
    Inherits GenericResponse(Of LoginDetails)
End Class

<DataContract>
Public Class GetLanguagesResult
    <DataMember(Name:="languages")>
    Public Property Languages As SoveliaLanguage()
End Class


<DataContract>
Public Class SoveliaLanguage
    <DataMember(Name:="name")>
    Public Property Name As String
    ''' <summary>
    ''' Returns Name, so a language appears as its name wherever it is converted to text, for
    ''' example when shown in a list.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
#End Region
