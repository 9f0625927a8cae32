' Describes the JSON body of an event notification for the DataContract serializer: an event name,
' a free-text message and an array of SoveliaObject items. Each item carries a uid and baskets of
' named fields, and every field value is a string array rather than a single string, so a field
' such as SheetCode can hold two entries while most hold one.
Imports System.Runtime.Serialization

''' <summary>
''' Only members marked DataMember are serialized, and the Name argument, not the property name,
''' selects the JSON key. A property can therefore be renamed without changing the wire format,
''' while editing a Name string changes which key is read or written.
''' </summary>
<DataContract>
Public Class EventResponse
   '{
   '"event":"prepare",
   '"eventMessage":"",
   '"objects":[{"uid":"a3641947-89d0-41be-8766-246e3850f965",
   '"baskets":[{"fields":[{"name":"Discipline","value":["generic"]},
   '{"name":"Project","value":["9999"]},
   '{"name":"PackageCode","value":["000"]},
   '{"name":"SubSystem","value":["999"]},
   '{"name":"Location","value":["AAA"]},
   '{"name":"SystemSystemCode","value":["000000"]},{"name":"DocumentNumber","value":["tst12345"]},{"name":"Revision","value":["01"]},{"name":"Classification","value":["none"]},
   '{"name":"DocID","value":["CW000001"]},
   '{"name":"ProjectCode","value":["9999"]},
   '{"name":"DocKey","value":["CW000001_rev-01"]},
   '{"name":"Typetree","value":["Drawing"]},
   '{"name":"SheetCode","value":[
   '   "C01",
   '"C02"]},
   '{"name":"IFC_EntityName","value":["IFCDOCUMENTSHEET"]},
   '{"name":"IFC_ObjectType","value":["IFCDOCUMENTSHEET/2D-DRAWING/26bd217d-5750-4ec1-9264-985870d5aab1"]},
   '{"name":"IFC_OwnerHistory","value":["TCPPDMCU"]},{"name":"IFC_ObjectPlacement","value":["IfcAxis2Placement2D with Location:  (0.0, 0.0) and Axis: (1.0, 0.0)"]},{"name":"IFC_Description","value":["SHEET-PDF/Master"]},
   '{"name":"PDM_PDMClass","value":["CRS_Drawing (CRS_Drawing)"]},
   '{"name":"Project_Code","value":["60-7"]},
   '{"name":"Contract_ID","value":["42002"]},
   '{"name":"Vendor_ID","value":["02"]},
   '{"name":"CRS_Drawing_ID","value":["60-7_02_TUG_AAA000000_COM_ARC_ENG_DRAW_MAIN_CW000001_C02"]}]}]}]}
 
   <DataMember(Name:="event")>
   Property [Event] As String

   ''' <summary>
   ''' Message maps to the eventMessage key, which arrives as an empty string in the sample payload
   ''' rather than being omitted. Code that reads it should treat empty as an ordinary value.
   ''' </summary>
   <DataMember(Name:="eventMessage")>
   Property Message As String

   '"objects":[{"uid":"a3641947-89d0-41be-8766-246e3850f965",
   '"baskets":[
   '   {"fields":[{"name":"Discipline","value":["generic"]},
   '    {"name":"Project","value":["9999"]},
   '    {"name":"PackageCode","value":["000"]},
   '    {"name":"SubSystem","value":["999"]},
   '    {"name":"Location","value":["AAA"]},
   '    {"name":"SystemSystemCode","value":["000000"]},
   '    {"name":"DocumentNumber","value":["tst12345"]},
   '    {"name":"Revision","value":["01"]},{"name":"Classification","value":["none"]},
   '    {"name":"DocID","value":["CW000001"]},
   '    {"name":"ProjectCode","value":["9999"]},
   '    {"name":"DocKey","value":["CW000001_rev-01"]},
   '    {"name":"Typetree","value":["Drawing"]},
   '    {"name":"SheetCode","value":["C01","C02"]}]}]}]}
   '"baskets":[{"fields":[
   '{"name":"Discipline","value":["generic"]},{"name":"Project","value":["9999"]},{"name":"PackageCode","value":["000"]},{"name":"SubSystem","value":["999"]},{"name":"Location","value":["AAA"]},
   '{"name":"SystemSystemCode","value":["000000"]},{"name":"DocumentNumber","value":["tst12345"]},{"name":"Revision","value":["01"]},{"name":"Classification","value":["none"]},{"name":"DocID","value":["CW000001"]},
   '{"name":"ProjectCode","value":["9999"]},{"name":"DocKey","value":["CW000001_rev-01"]},{"name":"Typetree","value":["Drawing"]},{"name":"SheetCode","value":["C01","C02"]}]}]}]}

   <DataMember(Name:="objects")>
   Property Objects As SoveliaObject()

End Class
