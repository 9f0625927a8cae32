' Data contract for a license file status, pairing a pk number with a message, both marked with
' Log.
Imports System.Runtime.Serialization

Namespace SolbeLia.Library.Application
    <DataContract(Name:="license_file_status")>
    Public Class LicenseFileStatus
        <DataMember(Name:="pk")>
        <Log>
        Public Property Pk As Integer

        <DataMember(Name:="message")>
        <Log>
        Public Property Message As String
    End Class
End Namespace
