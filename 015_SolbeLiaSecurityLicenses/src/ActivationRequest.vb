' Data contract for the JSON body of a license activation request: each property maps to a
' snake_case member such as activation_key or hostid and is tagged with Log.
Imports System.Runtime.Serialization
Imports SolbeLia.Library

<DataContract(Name:="ActivationRequest")>
Public Class ActivationRequest

  <DataMember(Name:="product", EmitDefaultValue:=False)>
  <Log> Public Property Product As String

  <Log> <DataMember(Name:="version")> Public Property Version As String

  <DataMember(Name:="license_type")>
  <Log> Public Property LicenseType As String

  <Log> <DataMember(Name:="server_port")> Public Property ServerPort As Integer

  <DataMember(Name:="isv_port")>
  <Log> Public Property ISVPort As Integer

  <DataMember(Name:="workstation")>
  <Log> Public Property Workstation As String

  <DataMember(Name:="activation_key")>
  <Log> Public Property Key As String

  <DataMember(Name:="hostid")>
  <Log> Public Property HostId As String

  ''' <summary>
  ''' Because EmitDefaultValue is False, a zero ActivateForDays is left out of the JSON entirely,
  ''' and so is a Nothing Product.
  ''' </summary>
  <Log> <DataMember(Name:="activate_for_days", EmitDefaultValue:=False)> Public Property ActivateForDays As Integer


End Class
