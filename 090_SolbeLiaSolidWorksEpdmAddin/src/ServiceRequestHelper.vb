' Carries out one workflow service request from start to finish and returns the callback's result.
' Execute checks the properties, builds a duplex channel factory from the configuration read for
' Port, opens a channel with the callback as its callback object, and registers a listener. It
' then invokes the request delegate, stores the returned task Id on the operation and on the
' callback, and blocks in WaitForCompletion. The callback holds the factory, the channel and the
' listener id, and its CloseConnection runs in the Finally, even when a step throws or the token
' is cancelled.
Imports System.ServiceModel.Configuration
Imports System.Threading
Imports SolbeLia.SolidWorks.EpdmAddin.ObveVikService
Imports SolbeLia.SolidWorks.EpdmAddinUserInterface

''' <summary>
''' T is both the callback object for the duplex channel and the waiter; T2 is the result its
''' WaitForCompletion returns.
''' </summary>
Public Class ServiceRequestHelper(Of T As {CallbackBase(Of T2)}, T2 As CallbackResult)

    Public Sub New(request As Func(Of String, String, CommandData(), IWorkflowActivityService, ActivityTask))

        _request = request

    End Sub
    
    Public Property ProfilePath As String
    Public Property Id As String
    Public Property Data As CommandData()
    Public Property Operation As SolbeLia.SolidWorks.EpdmAddinUserInterface.RunActionOperation
    Public Property Token As CancellationToken

    ''' <summary>
    ''' Starts at -1, so ValidateProperties rejects a helper whose port was never set; zero and
    ''' above pass.
    ''' </summary>
    Public Property Port As Integer = -1
    Private ReadOnly _request As Func(Of String, String, CommandData(), IWorkflowActivityService, ActivityTask)

    Private Sub ValidateProperties()
        If String.IsNullOrEmpty(Me.ProfilePath) Then Throw New EpdmAddinException("ProfilePath is empty.")
        If String.IsNullOrEmpty(Me.Id) Then Throw New EpdmAddinException("Id is empty.")
        If Me.Operation Is Nothing Then Throw New EpdmAddinException("Operation is null.")
        If Me.Port < 0 Then Throw New EpdmAddinException($"Port is: {Me.Port}")
    End Sub
    ''' <summary>
    ''' The middle logic for all service request.
    ''' </summary>
    Public Function Execute(callback As T) As T2
        callback.Token = Me.Token
        ' Stays Guid.Empty if anything fails before RegisterListener, and that is the value
        ' CloseConnection then receives.
        Dim listenerId = Guid.Empty

        Dim result As T2 = Nothing

        Try
            ' The token is checked between each blocking step, so a cancellation throws
            ' OperationCanceledException before the next call. The Finally still closes the
            ' connection.
            Me.Token.ThrowIfCancellationRequested()

            Me.ValidateProperties()
            Me.Token.ThrowIfCancellationRequested()
            Dim configuration = ServiceHelper.GetConfiguration(callback.Log, Me.Port)
            Me.Token.ThrowIfCancellationRequested()
            Dim factory As ConfigurationDuplexChannelFactory(Of IWorkflowActivityServiceChannel) = New ConfigurationDuplexChannelFactory(Of IWorkflowActivityServiceChannel)(callback, "WorkflowActivityService", Nothing, configuration)

            callback.Factory = factory
            Me.Token.ThrowIfCancellationRequested()
            Dim channel As IWorkflowActivityServiceChannel = factory.CreateChannel()

            callback.Client = channel
            Me.Token.ThrowIfCancellationRequested()
            channel.Open()
            Me.Token.ThrowIfCancellationRequested()
            listenerId = channel.RegisterListener()

            ' The delegate chooses the operation, for example EnqueueCommand, and receives the
            ' already opened channel as its service.
            Dim task = _request.Invoke(Me.ProfilePath, Me.Id, Me.Data, channel)

            ' The operation and the callback must both get the task Id before the wait, because
            ' aborting the activity needs it.
            Me.Operation.ActionId = task.Id
            callback.ActivityId = task.Id
            callback.CanAbort = True 'Enable cancellation.
            callback.Operation = Me.Operation
           
            result = callback.WaitForCompletion()


        Finally
            If callback IsNot Nothing Then
                callback.CloseConnection(listenerId)
            End If
        End Try

        Return result

    End Function

End Class
