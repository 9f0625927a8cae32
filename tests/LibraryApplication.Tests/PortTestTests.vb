Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Input
Imports SolbeLia.Library.Application
Imports Xunit

Public Class PortTestTests

    ''' <summary>
    ''' The licence-server port test connects to each listed port of the host: a listening port
    ''' succeeds, a closed one fails, and text that is no port is skipped.
    ''' </summary>
    <Fact>
    Public Sub PortTestReportsListeningAndClosedPorts()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim closed As New TcpListener(IPAddress.Loopback, 0)
        closed.Start()
        Dim openPort = DirectCast(listener.LocalEndpoint, IPEndPoint).Port
        Dim closedPort = DirectCast(closed.LocalEndpoint, IPEndPoint).Port
        closed.Stop()
        ' The command gives each port 100 ms: a first connect warms the socket code up beforehand.
        Using warmUp As New TcpClient()
            warmUp.ConnectAsync(IPAddress.Loopback, openPort).Wait()
        End Using
        Dim context As New SingleThreadContext()
        Dim previous = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(context)
        Try
            Dim settings As New TestSettings With {.LicenseManagerHostName = "127.0.0.1", .LicenseManagerPort = openPort}
            Using app As New TestApplication(settings, New TestLicense())
                Dim presenter As New PortConfigurationTestViewPresenter(app)
                presenter.Ports = $"{openPort}, {closedPort}, x"
                Dim command As ICommand = presenter.TestConnectionCommand
                command.Execute(Nothing)
                context.Pump(Function() Not presenter.IsTestRunning, TimeSpan.FromSeconds(10))

                Assert.False(presenter.IsTestRunning)
                Assert.Equal({$"Connection to port {openPort} succeeded!", $"Connection to port {closedPort} failed."}, presenter.PortConnectionTestResults)
                Assert.True(command.CanExecute(Nothing))
            End Using
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(previous)
            listener.Stop()
        End Try
    End Sub

End Class
