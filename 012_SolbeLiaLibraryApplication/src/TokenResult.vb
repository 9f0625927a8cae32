' Data contract holding one string, serialized under the member name token.
Imports System.Runtime.Serialization

Namespace SolbeLia.Library.Application

    <DataContract(Name:="TokenResult")>
    Public Class TokenResult
        <DataMember(Name:="token")>
        Public Property Token As String
    End Class
End Namespace
