Partial Public Class JiraSoapServiceService

    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function logout(ByVal in0 As String) As <System.Xml.Serialization.SoapElementAttribute("logoutReturn")> Boolean
        Dim results() As Object = Me.Invoke("logout", New Object() {in0})
        Return CType(results(0),Boolean)
    End Function
End Class
