''' <summary>
''' Starts the Network License Manager service through the parent presenter, then the License
''' Refresh Service too when ControlRefreshService is True, always in that order.
''' </summary>
Public Class StartRLMServiceCommand
    Inherits ServicePresenterCommand

#Region "Construction"

    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Start Service", "Start Network License Manager Service")
    End Sub

#End Region

#Region "Execute"

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        'Start the LM Service
        ServicePresenter.StartRLMService(False)

        'Start the LRS Service
        If ServicePresenter.ControlRefreshService Then
            ServicePresenter.StartRefreshService(False)
        End If
    End Sub

#End Region

End Class
