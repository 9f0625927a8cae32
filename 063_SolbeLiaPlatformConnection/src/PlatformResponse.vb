' Defines the data contracts exchanged with the platform's web service: request bodies, the
' objects they reference, and the result shapes read back. Result types build on one another:
' CsrfTokenResult adds a token to the common status fields, and the download-ticket, document and
' document-file results add a Data array on top of that. GetEcosystemPayload's shared factories
' each return a fully populated query for one relation lookup. Any DataMember without an explicit
' Name is matched by the exact property name, so renaming such a property changes its wire name.
Imports System.Runtime.Serialization

''' <summary>
''' Common status fields that every CsrfTokenResult-derived result also carries, because they
''' inherit this class.
''' </summary>
<DataContract()>
Public Class PlatformResponse

    <DataMember()>
    Public Property Success As Boolean

    <DataMember()>
    Public Property StatusCode As Integer

    <DataMember()>
    Public Property Items As Integer

    ''' <summary>
    ''' The wire name is "error", not the property name, so a mismatch in case or spelling leaves
    ''' ErrorMessage as Nothing.
    ''' </summary>
    <DataMember(Name:="error")>
    Public Property ErrorMessage As String

End Class

''' <summary>
''' Adds the token's Name and Value pair. The download-ticket, document and document-file results
''' inherit it along with the status fields.
''' </summary>
<DataContract()>
Public Class CsrfTokenResult
    Inherits PlatformResponse

    <DataMember()>
    Public Property Csrf As CsrfToken

End Class

<DataContract()>
Public Class CsrfToken

    <DataMember()>
    Public Property Name As String

    <DataMember()>
    Public Property Value As String

End Class

''' <summary>
''' Request body whose "data" array holds only object ids, each wrapped in GenericPlatformObject.
''' </summary>
<DataContract()>
Public Class DownloadDocumentsRequest

    <DataMember(Name:="data")>
    Public Property Data As GenericPlatformObject()

End Class

''' <summary>
''' Short wire names: "lt" maps to LoginTicket and "response" maps to Response.
''' </summary>
<DataContract()>
Public Class LoginTicketResult

    <DataMember(Name:="response")>
    Public Property Response As String

    <DataMember(Name:="lt")>
    Public Property LoginTicket As String

End Class

''' <summary>
''' Objects carries only ids. The serialized name is "Objects", which is case-sensitive.
''' </summary>
<DataContract()>
Public Class GetEcosystemResult

    <DataMember()>
    Public Property Objects As GenericPlatformObject()

End Class

<DataContract()>
Public Class GenericPlatformObject

    <DataMember(Name:="id")>
    Public Property Id As String

End Class

''' <summary>
''' Relation-lookup query for a single starting item. The factories below set the same WidgetId,
''' Label, Language, RestrictedMode and ResponseMode values, and differ only in Direction, the
''' item's Taxonomies and the single relation name.
''' </summary>
<DataContract()>
Public Class GetEcosystemPayload

    <DataMember(Name:="widgetId")>
    Public Property WidgetId As String
    <DataMember(Name:="label")>
    Public Property Label As String
    <DataMember(Name:="lang")>
    Public Property Language As String
    <DataMember(Name:="direction")>
    Public Property Direction As String
    <DataMember(Name:="restrictedMode")>
    Public Property RestrictedMode As Boolean
    <DataMember(Name:="responseMode")>
    Public Property ResponseMode As String
    <DataMember(Name:="items")>
    Public Property Items As EcosystemItem()
    ''' <summary>
    ''' Declared as IEnumerable(Of String), but every factory assigns a one-element String array.
    ''' </summary>
    <DataMember(Name:="relations")>
    Public Property Relations As IEnumerable(Of String)

    ''' <summary>
    ''' Starts from an engineering item and follows "v6_cad_document_caddrawing_from" with Direction
    ''' "in". For example, passing an item id gives Items with one VPMReference entry carrying that
    ''' id.
    ''' </summary>
    Public Shared Function ForFindingDrawingByEngineeringItemId(engItemId As String) As GetEcosystemPayload
        Dim payload As New GetEcosystemPayload
        payload.WidgetId = "CW6"
        payload.Label = "Dummy Label"
        payload.Language = "en"
        payload.Direction = "in"
        payload.RestrictedMode = False
        payload.ResponseMode = "ObjectsAndLinks"
        payload.Items = New EcosystemItem() {New EcosystemItem() With {
            .Id = engItemId,
            .Taxonomies = "types/PLMEntity/PLMReference/PLMCoreReference/LPAbstractReference/PHYSICALAbstractReference/VPMReference",
            .ServiceId = "3DSpace",
            .Type = "VPMReference"
        }}
        payload.Relations = New String() {"v6_cad_document_caddrawing_from"}
        Return payload
    End Function

    ''' <summary>
    ''' Same query as the drawing lookup except for the relation, which is "XCADItem_from".
    ''' </summary>
    Public Shared Function ForFindingCadDocumentByEngineeringItemId(engItemId As String) As GetEcosystemPayload
        Dim payload As New GetEcosystemPayload
        payload.WidgetId = "CW6"
        payload.Label = "Dummy Label"
        payload.Language = "en"
        payload.Direction = "in"
        payload.RestrictedMode = False

        payload.ResponseMode = "ObjectsAndLinks"
        payload.Items = New EcosystemItem() {New EcosystemItem() With {
            .Id = engItemId,
            .Taxonomies = "types/PLMEntity/PLMReference/PLMCoreReference/LPAbstractReference/PHYSICALAbstractReference/VPMReference",
            .ServiceId = "3DSpace",
            .Type = "VPMReference"
        }}
        payload.Relations = New String() {"XCADItem_from"}
        Return payload
    End Function

    ''' <summary>
    ''' Reverses the CAD-document lookup: the starting item is a document, the taxonomy path ends in
    ''' XCADModelRepReference, Direction is "out" and the relation is "XCADItem_to".
    ''' </summary>
    Public Shared Function ForFindingEngineeringItemIdByDocumentId(docId As String) As GetEcosystemPayload
        Dim payload As New GetEcosystemPayload
        payload.WidgetId = "CW6"
        payload.Label = "Dummy Label"
        payload.Language = "en"
        payload.Direction = "out"
        payload.RestrictedMode = False

        payload.ResponseMode = "ObjectsAndLinks"
        payload.Items = New EcosystemItem() {New EcosystemItem() With {
            .Id = docId,
            .Taxonomies = "types/PLMEntity/PLMReference/PLMCoreRepReference/XCADModelRepReference",
            .ServiceId = "3DSpace",
            .Type = "VPMReference"
        }}
        payload.Relations = New String() {"XCADItem_to"}
        Return payload
    End Function

    ''' <summary>
    ''' Follows "v6_structure_to" outward from the given item, using the same item taxonomy as the
    ''' engineering-item lookups.
    ''' </summary>
    Public Shared Function ForComponents(itemId As String) As GetEcosystemPayload
        Dim payload As New GetEcosystemPayload
        payload.WidgetId = "CW6"
        payload.Label = "Dummy Label"
        payload.Language = "en"
        payload.Direction = "out"
        payload.RestrictedMode = False
        payload.ResponseMode = "ObjectsAndLinks"
        payload.Items = New EcosystemItem() {New EcosystemItem() With {
            .Id = itemId,
            .Taxonomies = "types/PLMEntity/PLMReference/PLMCoreReference/LPAbstractReference/PHYSICALAbstractReference/VPMReference",
            .ServiceId = "3DSpace",
            .Type = "VPMReference"
        }}
        payload.Relations = New String() {"v6_structure_to"}
        Return payload
    End Function

End Class

''' <summary>
''' The property Taxonomies is sent under the name "relTypesTaxonomies", and each factory fills in a
''' full slash-separated type path.
''' </summary>
<DataContract()>
Public Class EcosystemItem

    <DataMember(Name:="id")>
    Public Property Id As String
    <DataMember(Name:="relTypesTaxonomies")>
    Public Property Taxonomies As String
    <DataMember(Name:="serviceId")>
    Public Property ServiceId As String
    <DataMember(Name:="type")>
    Public Property Type As String

End Class

''' <summary>
''' Contract with no members, for requests whose body needs no fields.
''' </summary>
<DataContract()>
Public Class DummyRequest

End Class


''' <summary>
''' Inherits the status and token fields, and adds one DownloadTicket per requested object.
''' </summary>
<DataContract()>
Public Class DownloadTicketResult
    Inherits CsrfTokenResult

    <DataMember()>
    Public Property Data As DownloadTicket()

End Class

<DataContract()>
Public Class DownloadTicket

    <DataMember()>
    Public Property Id As String

    ''' <summary>
    ''' DataElements is a single object per ticket, unlike the DocumentFile arrays. It carries the
    ''' TicketUrl and FileName pair.
    ''' </summary>
    <DataMember()>
    Public Property DataElements As DownloadTicketDataElement

End Class

<DataContract()>
Public Class DownloadTicketDataElement

    <DataMember()>
    Public Property TicketUrl As String

    <DataMember()>
    Public Property FileName As String

End Class

''' <summary>
''' Each Document can carry RelatedData with owner ids and the files attached to it.
''' </summary>
<DataContract()>
Public Class DocumentResult
    Inherits CsrfTokenResult

    <DataMember()>
    Public Property Data As Document()

End Class

''' <summary>
''' Both members are arrays, so one document can list several owners and several files.
''' </summary>
<DataContract()>
Public Class DocumentRelatedData

    <DataMember()>
    Public Property OwnerInfo As OwnerInfo()

    <DataMember()>
    Public Property Files As DocumentFile()

End Class

<DataContract()>
Public Class OwnerInfo

    <DataMember()>
    Public Property Id As String

End Class

''' <summary>
''' Inherits the status and token fields, and returns DocumentFile entries directly rather than
''' nested under a Document.
''' </summary>
<DataContract()>
Public Class DocumentFileResult
    Inherits CsrfTokenResult

    <DataMember()>
    Public Property Data As DocumentFile()

End Class

Public Class Document

    <DataMember()>
    Public Property Id As String

    <DataMember()>
    Public Property Type As String

    <DataMember()>
    Public Property RelatedData As DocumentRelatedData

End Class

Public Class DocumentFile

    <DataMember()>
    Public Property Id As String

    <DataMember()>
    Public Property DataElements As DocumentFileDataElements

End Class

<DataContract()>
Public Class DocumentFileDataElements

    ''' <summary>
    ''' FileSize is kept as a String, so a caller must parse it before doing any arithmetic.
    ''' </summary>
    <DataMember()>
    Public Property FileSize As String

    <DataMember()>
    Public Property FileChecksum As String

    <DataMember()>
    Public Property Title As String

    <DataMember()>
    Public Property Format As String

    <DataMember()>
    Public Property Image As String

End Class
