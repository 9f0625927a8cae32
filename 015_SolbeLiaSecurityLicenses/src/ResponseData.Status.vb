Imports System.Net
Imports System.Net.Http.Headers

Partial Public Class ResponseData(Of T)

    ''' <summary>
    ''' The HTTP status of the reply; set by the requests that go through ServerInfo.
    ''' </summary>
    Public Property StatusCode As HttpStatusCode

    Public Property Headers As HttpHeaders

End Class
