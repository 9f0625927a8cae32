' Maps the reply to a file upload: a files array in which each entry records a stored file's name,
' uid, format, sheet number, size, timestamps, checksum, lock holder and primary flag, all read
' through DataContract Name mappings.
Imports System.Runtime.Serialization

<DataContract()>
Public Class UploadFileResponse
   Inherits GenericResponse(Of SoveliaFilesResponse)
   '{"files":[{"name":"1234_60-7_02_TUG_AAA000000_COM_ARC_ENG_DRAW_M3D_000_C01.ifc","uid":"d04e50c4-0f60-4e52-96e5-aaafa89df04c","format":"ifc","sheetNo":0,"size":623724,"modified":"2024-04-16T13:49:37.0059997-04:00","md5":"7a22f16b6209dd118df57700311544b4","created":"2024-04-16T13:49:37.0059997-04:00","lockedBy":"","isPrimary":true}]}
End Class

<DataContract()>
Public Class SoveliaFilesResponse

   <DataMember(Name:="files")>
   Public Property Files As SoveliaFile()
End Class

<DataContract()>
Public Class SoveliaFile
   ' {
   '    "name": "1234_60-7_02_TUG_AAA000000_COM_ARC_ENG_DRAW_M3D_000_C01.ifc",
   '    "uid": "d04e50c4-0f60-4e52-96e5-aaafa89df04c",
   '    "format": "ifc",
   '    "sheetNo": 0,
   '    "size": 623724,
   '    "modified": "2024-04-16T13:49:37.0059997-04:00",
   '    "md5": "7a22f16b6209dd118df57700311544b4",
   '    "created": "2024-04-16T13:49:37.0059997-04:00",
   '    "lockedBy": "",
   '    "isPrimary": true
   '}
   <DataMember(Name:="name")>
   Property Name As String

   <DataMember(Name:="uid")>
   Property Uid As String

   <DataMember(Name:="format")>
   Property Format As String

   ''' <summary>
   ''' SheetNo is a plain Integer, so a missing key leaves 0, which cannot be told apart from sheet
   ''' 0.
   ''' </summary>
   <DataMember(Name:="sheetNo")>
   Property SheetNo As Integer

   <DataMember(Name:="size")>
   Property Size As Integer

   ''' <summary>
   ''' Modified and Created stay as the raw offset-bearing strings, and no date parsing happens
   ''' here.
   ''' </summary>
   <DataMember(Name:="modified")>
   Property Modified As String

   ''' <summary>
   ''' The checksum is kept as the hex string received and is not checked against file contents in
   ''' this class.
   ''' </summary>
   <DataMember(Name:="md5")>
   Property Md5 As String

   <DataMember(Name:="created")>
   Property Created As String

   ''' <summary>
   ''' LockedBy arrives as an empty string in the sample rather than being omitted.
   ''' </summary>
   <DataMember(Name:="lockedBy")>
   Property LockedBy As String

   ''' <summary>
   ''' IsPrimary is nullable, so an absent key gives Nothing instead of False.
   ''' </summary>
   <DataMember(Name:="isPrimary")>
   Property IsPrimary As Boolean?

End Class
