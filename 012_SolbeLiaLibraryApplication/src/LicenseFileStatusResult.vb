' Data contract wrapper whose only member, license_file_status, holds the nested LicenseFileStatus
' object.
Imports System.Runtime.Serialization

Namespace SolbeLia.Library.Application
    <DataContract(Name:="license_file_status_result")>
    Public Class LicenseFileStatusResult
        <DataMember(Name:="license_file_status")>
        Public Property Status As LicenseFileStatus
    End Class
End Namespace
