' Data contract that reads a single detail string from JSON.
Imports System.Runtime.Serialization
Imports SolbeLia.Library

<DataContract(Name:="AuthorizationDetail")>
Public Class AuthorizationDetail
  <Log> <DataMember(Name:="detail")> Public Property Detail As String
End Class
