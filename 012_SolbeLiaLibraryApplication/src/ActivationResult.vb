' Data contract read back from activation: a nested activation_status object, plus the
' random_string value exposed as FileKey.
Imports System.Runtime.Serialization

Namespace SolbeLia.Library.Application
    <DataContract(Name:="result")>
    Public Class ActivationResult
        <DataMember(Name:="activation_status")>
        <Log>
        Public Property Status As ActivationStatus

        <DataMember(Name:="random_string")>
        <Log>
        Public Property FileKey As String
    End Class
End Namespace
