' Data contract holding a single detail text, serialized under the member name detail.
Imports System.Runtime.Serialization

Namespace SolbeLia.Library.Application
    <DataContract(Name:="AuthorizationDetail")>
    Public Class AuthorizationDetail
        <DataMember(Name:="detail")>
        Public Property Detail As String
    End Class
End Namespace
