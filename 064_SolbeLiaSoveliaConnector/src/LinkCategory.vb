' Reads the link-query keys criteria, direction and mode as plain strings, and the linked entries
' as SoveliaObjectBase items.
Imports System.Runtime.Serialization

<DataContract>
Public Class LinkCategory
   '{"event":"Linked","eventMessage":"",
   '"objects":[{"uid":"1f90e65d-299a-4aab-9074-ab233465e0be","baskets":[{"fields":[
   '{"name":"DocID","value":["441001"]},{"name":"DocKey","value":["441001_rev-3"]},{"name":"TypeTree","value":["Drawing"]},{"name":"ClassName","value":["(Executed) Asbuilt"]},
   ' {"name":"CRS_Drawing_ID","value":["60-7_02_TUG_AAA000000_COM_ARC_ENG_DRAW_MAIN_441001_C03"]},{"name":"Description","value":["Executed As-built/Work Package Transmittal Form"]}]}],"criteria":"Filtering",
   '"direction":"downward","mode":"getRelated","links":[{"uid":"0b87ac9c-e1bb-4f38-abd9-1d5dfc3cf54f"},{"uid":"d04e50c4-0f60-4e52-96e5-aaafa89df04c"}]}]}

   <DataMember(Name:="criteria")>
   Property Criteria As String

   <DataMember(Name:="direction")>
   Property Direction As String

   <DataMember(Name:="mode")>
   Property Mode As String

   ''' <summary>
   ''' Each link in the sample carries only a uid, so Baskets on these entries stays Nothing after
   ''' deserialization.
   ''' </summary>
   <DataMember(Name:="links")>
   Property Links As SoveliaObjectBase()

End Class
