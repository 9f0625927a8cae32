Imports System.Collections.Concurrent
Imports SolbeLia.Platform.Connection
Imports Xunit

Public Class EventListenerTests

    <Fact>
    Public Sub EventListener_HandsBrokerEventToCallback_AndAcknowledgesIt()
        Using broker As New BrokerStandIn()
            broker.Agents("agent1") = "agent-pw"
            Dim received As New BlockingCollection(Of Message)
            Dim settings = New ConnectionSettings With {.BrokerUris = {broker.Uri}, .AgentId = "agent1", .Password = "agent-pw", .TenantId = "R1132100"}
            Dim listener = New EventListener(settings, Sub(m) received.Add(m), Sub(s) Trace.WriteLine(s))
            listener.OpenConnection()
            Try
                Assert.True(broker.Publish("3dsevents.R1132100.3DSpace.user",
                    "{""id"":""e1"",""time"":""2024-05-02T10:00:00Z"",""metadata"":{""tenantId"":""R1132100""}," &
                    """data"":{""eventClass"":""Document"",""eventType"":""Modify"",""subject"":{""identifier"":""DRW1""}}}", TimeSpan.FromSeconds(10)))
                Dim message As Message = Nothing
                Assert.True(received.TryTake(message, TimeSpan.FromSeconds(10)))

                Assert.Equal("Document DRW1 Modify", message.ToString())
                Assert.Equal("R1132100", message.Metadata.TenantId)
                Assert.True(Threading.SpinWait.SpinUntil(Function() broker.Acknowledged.Contains("msg-1"), 5000))
            Finally
                listener.CloseConnection()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Connection_ClosedBeforeItsHandleIsWaitedOn_ReleasesTheWait()
        Using broker As New BrokerStandIn()
            broker.Agents("agent1") = "agent-pw"
            Dim connection = New MessageBusConnection(broker.Uri, "agent1", "agent-pw", "R1132100", Nothing, Nothing)
            Dim closed = connection.Connect()
            connection.CloseConnection()
            Assert.True(closed.WaitOne(5000))
        End Using
    End Sub

    <Fact>
    Public Sub BrokerLoop_EndsWhenNoBrokerIsConfigured()
        Dim settings = New ConnectionSettings With {.BrokerUris = New String() {}}
        Dim pass = Task.Run(Function() settings.LoopBrokerUrisForever().Count())
        Assert.True(pass.Wait(5000))
        Assert.Equal(0, pass.Result)
    End Sub

End Class
