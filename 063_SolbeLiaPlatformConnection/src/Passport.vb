''' <summary>
''' Targets the api's iam service root. GetLoginTicket requests the login authentication parameters
''' and deserializes them into a LoginTicketResult.
''' </summary>
Public Class Passport
    Inherits PlatformWebServices


    Public Sub New(ByVal parent As PlatformApi)
        MyBase.New(parent, parent.CreateUriBuilderFor("iam", "."))
    End Sub

    Public Async Function GetLoginTicket() As Task(Of LoginTicketResult)
        Dim ub = UriBuilder.WithPath("/login?action=get_auth_params")
        Return Await Api.GetObject(Of LoginTicketResult)(ub)

    End Function

End Class
