' Metadata block of a Message: service, geo and tenant ids under camelCase JSON keys.
#Region "import namespaces"
Imports System.Runtime.Serialization
#End Region

<DataContract()>
Public Class Metadata
    <DataMember(Name:="serviceId")>
    Public Property ServiceId As String
    <DataMember(Name:="geoId")>
    Public Property GeoId As String
    <DataMember(Name:="tenantId")>
    Public Property TenantId As String
End Class
