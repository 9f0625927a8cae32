''' <summary>
''' Stops the Network License Manager service through the parent presenter, and also the refresh
''' service when ControlRefreshService is set, mirroring the start command.
''' </summary>
Public Class StopRLMServiceCommand : Inherits ServicePresenterCommand
    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Stop Service", "Stop Network License Manager Service")


    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Me.ServicePresenter.StopRLMService()
        If Me.ServicePresenter.ControlRefreshService Then
            Me.ServicePresenter.StopRefreshService()
        End If

    End Sub
End Class
