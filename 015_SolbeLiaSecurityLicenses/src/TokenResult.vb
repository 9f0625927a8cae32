' Data contract that reads one token string from the JSON member token.
Imports System.Runtime.Serialization
Imports SolbeLia.Library

<DataContract(Name:="TokenResult")>
Public Class TokenResult
  <DataMember(Name:="token")> Public Property Token As String
End Class
