' Data contracts for parsing activation and license-file-status responses: ActivationResult holds
' an ActivationStatus read from activation_status, and LicenseFileStatusResult holds a
' LicenseFileStatus read from license_file_status. Every member is tagged with Log.
Imports System.Runtime.Serialization
Imports SolbeLia.Library

<DataContract(Name:="result")>
Public Class ActivationResult

  <Log> <DataMember(Name:="activation_status")> Public Property Status As ActivationStatus
  ''' <summary>
  ''' Filled from the JSON member random_string, not from a member named after the property.
  ''' </summary>
  <Log> <DataMember(Name:="random_string")> Public Property FileKey As String

End Class

<DataContract(Name:="activation_status")>
Public Class ActivationStatus
  <DataMember(Name:="id")> <Log> Public Property Id As Integer
  <DataMember(Name:="pk")> <Log> Public Property Pk As Integer
  <DataMember(Name:="message")> <Log> Public Property Message As String
End Class

<DataContract(Name:="license_file_status_result")>
Public Class LicenseFileStatusResult
  <DataMember(Name:="license_file_status")> <Log> Public Property Status As LicenseFileStatus
End Class

<DataContract(Name:="license_file_status")>
Public Class LicenseFileStatus
  <DataMember(Name:="pk")> <Log> Public Property Pk As Integer
  <DataMember(Name:="message")> <Log> Public Property Message As String
End Class
