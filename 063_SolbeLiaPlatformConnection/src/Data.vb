' Data-contract classes for the event payload in a Message's data field. Data holds the event
' class, type, time, user, service and authorization, and nests a Subject and an [Object]. Each
' DataMember name sets the JSON key, so the wire names are camelCase while the properties are
' Pascal case.
#Region "import namespaces"
Imports System.Runtime.Serialization
#End Region

<DataContract()>
Public Class Data

    <DataMember(Name:="eventClass")>
    Public Property EventClass As String
    <DataMember(Name:="eventType")>
    Public Property EventType As String
    <DataMember(Name:="eventTime")>
    Public Property EventTime As Long
    <DataMember(Name:="serviceName")>
    Public Property ServiceName As String
    <DataMember(Name:="user")>
    Public Property User As String
    <DataMember(Name:="authorization")>
    Public Property Authorization As String
    <DataMember(Name:="subject")>
    Public Property Subject As Subject
    <DataMember(Name:="predicate")>
    Public Property Predicate As String
    <DataMember(Name:="object")>
    Public Property [Object] As [Object]

End Class

<DataContract()>
Public Class Subject

    <DataMember(Name:="source")>
    Public Property Source As String
    <DataMember(Name:="type")>
    Public Property Type As String
    <DataMember(Name:="identifier")>
    Public Property Identifier As String
    <DataMember(Name:="relativePath")>
    Public Property RelativePath As String

End Class

<DataContract()>
Public Class [Object]

    ''' <summary>
    ''' The JSON key begins with @, which no VB identifier can, so the DataMember name maps it onto
    ''' Type.
    ''' </summary>
    <DataMember(Name:="@type")>
    Public Property Type As String
    <DataMember(Name:="Value")>
    Public Property Value As String

End Class
