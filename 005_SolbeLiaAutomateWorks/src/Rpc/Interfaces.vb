Imports System.IO
Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports System.Text
Imports System.Xml
Imports SolbeLia.Interfaces.Cad

Namespace Rpc.Interfaces

    ''' <summary>
    ''' The service the CAD add-in offers to the stand-alone and command-line programs: it answers a
    ''' ping and runs a command, replying through the caller's ICallback.
    ''' </summary>
    <ServiceContract(CallbackContract:=GetType(ICallback))>
    Public Interface IAutomateWorksRpcService

        <OperationContract(IsOneWay:=True)>
        Sub Ping()

        <OperationContract(IsOneWay:=True)>
        Sub StartExecutingCommand(info As Command)

    End Interface

    ''' <summary>
    ''' The replies of the add-in: to a ping, and when a command starts, completes or fails (the
    ''' exception then comes serialized).
    ''' </summary>
    Public Interface ICallback

        <OperationContract(IsOneWay:=True)>
        Sub PingReply()

        <OperationContract(IsOneWay:=True)>
        Sub Started(info As Command)

        <OperationContract(IsOneWay:=True)>
        Sub Completed(info As Command)

        <OperationContract(IsOneWay:=True)>
        Sub Failed(info As Command, exceptionTypeName As String, serializedException As String)

    End Interface

    ''' <summary>
    ''' Turns an object, an exception for instance, into text that crosses the channel and back.
    ''' </summary>
    Public NotInheritable Class Serializer

        Private Sub New()
        End Sub

        Public Shared Function Serialize(Of T)(value As T) As String
            Dim serializer As New NetDataContractSerializer()
            Dim text As New StringBuilder()
            Using writer = XmlWriter.Create(text)
                serializer.WriteObject(writer, value)
            End Using
            Return text.ToString()
        End Function

        Public Shared Function Deserialize(Of T)(text As String) As T
            Dim serializer As New NetDataContractSerializer()
            Using reader = XmlReader.Create(New StringReader(text))
                Return DirectCast(serializer.ReadObject(reader), T)
            End Using
        End Function

    End Class

End Namespace
