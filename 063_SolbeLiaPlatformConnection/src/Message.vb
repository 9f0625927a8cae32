' Top-level envelope that a broker message body is deserialized into. It holds the routing fields,
' a Metadata block and the Data event payload, keyed by the DataMember names.
#Region "import namespaces"
Imports System.Runtime.Serialization
#End Region

<DataContract()>
Public Class Message
    
    <DataMember(Name:="specversion")>
    Public Property SpecVersion As String
    <DataMember(Name:="source")>
    Public Property Source As String
    <DataMember(Name:="type")>
    Public Property Type As String
    <DataMember(Name:="id")>
    Public Property Id As String
    <DataMember(Name:="time")>
    Public Property [Time] As Date
    <DataMember(Name:="timestamp")>
    Public Property Timestamp As Long
    <DataMember(Name:="metadata")>
    Public Property Metadata As Metadata
    <DataMember(Name:="contenttype")>
    Public Property ContentType As String
    <DataMember(Name:="data")>
    Public Property Data As Data

    Public Overrides Function ToString() As String
        ' Needs both Data and Data.Subject set, then joins the event class, subject identifier and
        ' event type with single spaces.
        Return String.Format("{0} {1} {2}", Data.EventClass, Data.Subject.Identifier, Data.EventType)
    End Function

End Class
