''' <summary>
''' Starts the Network License Manager service through the parent presenter, and also the refresh
''' service when the presenter's ControlRefreshService flag is set.
''' </summary>
Public Class StartRLMServiceCommand : Inherits ServicePresenterCommand

    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Start Service", "Start Network License Manager Service")


    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Me.ServicePresenter.StartRLMService(False)
        If Me.ServicePresenter.ControlRefreshService Then
            Me.ServicePresenter.StartRefreshService(False)
        End If

    End Sub
End Class
