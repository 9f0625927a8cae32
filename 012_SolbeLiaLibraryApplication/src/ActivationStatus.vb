' Data contract for the nested activation status: numeric id and pk plus a message text.
Imports System.Runtime.Serialization

Namespace SolbeLia.Library.Application
    <DataContract(Name:="activation_status")>
    Public Class ActivationStatus
        <DataMember(Name:="id")>
        Public Property Id As Integer
        <DataMember(Name:="pk")>
        Public Property Pk As Integer
        <DataMember(Name:="message")>
        Public Property Message As String

    End Class


End Namespace
