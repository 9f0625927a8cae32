Imports System.Configuration
Imports System.ServiceModel
Imports System.Threading
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' The add-in's side of the channel: it runs each command it is sent with the application's
''' command factory and tells the caller how it went. Its endpoints are configured in this
''' assembly's configuration file.
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Public Class RpcService
    Implements Rpc.Interfaces.IAutomateWorksRpcService

    Private ReadOnly _application As Application

    Public Sub New(application As Application)
        _application = application
    End Sub

    ''' <summary>
    ''' The configuration file of this assembly, where the "AutomateWorksRpcService" endpoints are.
    ''' </summary>
    Public Shared Function GetConfiguration() As Configuration
        Return ConfigurationManager.OpenExeConfiguration(GetType(RpcService).Assembly.Location)
    End Function

    ''' <summary>
    ''' The binding of the given kind ("netTcpBinding") with the named binding configuration of the section applied.
    ''' </summary>
    Friend Shared Function CreateBinding(section As System.ServiceModel.Configuration.ServiceModelSectionGroup, bindingName As String, bindingConfiguration As String) As Channels.Binding
        Dim bindings = section.Bindings(bindingName)
        Dim binding = DirectCast(Activator.CreateInstance(bindings.BindingType), Channels.Binding)
        Dim configured = bindings.ConfiguredBindings.FirstOrDefault(Function(b) b.Name = bindingConfiguration)
        If configured IsNot Nothing Then configured.ApplyConfiguration(binding)
        Return binding
    End Function

    Private Shared ReadOnly Property Callback As Rpc.Interfaces.ICallback
        Get
            Return OperationContext.Current.GetCallbackChannel(Of Rpc.Interfaces.ICallback)()
        End Get
    End Property

    Public Sub Ping() Implements Rpc.Interfaces.IAutomateWorksRpcService.Ping
        Callback.PingReply()
    End Sub

    Public Sub StartExecutingCommand(info As Command) Implements Rpc.Interfaces.IAutomateWorksRpcService.StartExecutingCommand
        Dim reply = Callback
        reply.Started(info)
        Try
            Using implementation = _application.CreateCommand(info)
                If implementation Is Nothing Then Throw New CommandFailedException(String.Format("Command {0} cannot be run here.", info.TypeName), info)
                implementation.Execute(CancellationToken.None)
            End Using
            reply.Completed(info)
        Catch ex As Exception
            reply.Failed(info, ex.GetType().FullName, Rpc.Interfaces.Serializer.Serialize(Of Exception)(ex))
        End Try
    End Sub

End Class

''' <summary>
''' The add-in's host of the service: its endpoints come from the same configuration file as the
''' callers' (RpcService.GetConfiguration), not from the CAD program's.
''' </summary>
Public Class RpcServiceHost
    Inherits ServiceHost

    Public Sub New(application As Application)
        MyBase.New(New RpcService(application))
        Dim section = System.ServiceModel.Configuration.ServiceModelSectionGroup.GetSectionGroup(RpcService.GetConfiguration())
        For Each endpoint As System.ServiceModel.Configuration.ServiceEndpointElement In section.Services.Services(GetType(RpcService).FullName).Endpoints
            AddServiceEndpoint(endpoint.Contract, RpcService.CreateBinding(section, endpoint.Binding, endpoint.BindingConfiguration), endpoint.Address)
        Next
    End Sub

End Class

''' <summary>
''' A duplex channel factory whose endpoint is read from the given configuration instead of the
''' application's configuration file.
''' </summary>
Public Class ConfigurationDuplexChannelFactory(Of TChannel)
    Inherits DuplexChannelFactory(Of TChannel)

    Private ReadOnly _configuration As Configuration

    Public Sub New(callbackInstance As Object, endpointConfigurationName As String, remoteAddress As EndpointAddress, configuration As Configuration)
        MyBase.New(callbackInstance)
        _configuration = configuration
        InitializeEndpoint(endpointConfigurationName, remoteAddress)
    End Sub

    Protected Overrides Sub ApplyConfiguration(configurationName As String)
        If _configuration Is Nothing Then
            MyBase.ApplyConfiguration(configurationName)
            Return
        End If
        Dim section = System.ServiceModel.Configuration.ServiceModelSectionGroup.GetSectionGroup(_configuration)
        Dim endpoint = section.Client.Endpoints.Cast(Of System.ServiceModel.Configuration.ChannelEndpointElement)().FirstOrDefault(Function(e) e.Name = configurationName)
        If endpoint Is Nothing Then Throw New InvalidOperationException(String.Format("No endpoint named {0} is configured.", configurationName))
        Me.Endpoint.Binding = RpcService.CreateBinding(section, endpoint.Binding, endpoint.BindingConfiguration)
        Me.Endpoint.Address = New EndpointAddress(endpoint.Address)
    End Sub

End Class
