' Data contract for an activation request. Each property is serialized under the snake_case name
' in its DataMember attribute, such as activation_key for Key and hostid for HostId, and every
' property also carries the Log attribute.
Imports System.Runtime.Serialization

Namespace SolbeLia.Library.Application
    <DataContract(Name:="ActivationRequest")>
    Public Class ActivationRequest

        <DataMember(Name:="product")>
        <Log>
        Public Property Product As String
        <DataMember(Name:="version")>
        <Log>
        Public Property Version As String

        <DataMember(Name:="license_type")>
        <Log>
        Public Property LicenseType As String

        <DataMember(Name:="workstation")>
        <Log>
        Public Property Workstation As String
        <DataMember(Name:="activation_key")>
        <Log>
        Public Property Key As String
        <DataMember(Name:="hostid")>
        <Log>
        Public Property HostId As String
    End Class
End Namespace
