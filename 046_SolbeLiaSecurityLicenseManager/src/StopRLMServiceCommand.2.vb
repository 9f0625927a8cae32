''' <summary>
''' Stops the Network License Manager service through the parent presenter and, when
''' ControlRefreshService is True, stops the License Refresh Service afterwards, in the same order
''' as starting.
''' </summary>
Public Class StopRLMServiceCommand
    Inherits ServicePresenterCommand

#Region "Construction"

    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Stop Service", "Stop Network License Manager Service")
    End Sub

#End Region

#Region "Execute"

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        'Stop the LM Service
        ServicePresenter.StopRLMService()

        'Stop the LRS Service
        If ServicePresenter.ControlRefreshService Then
            ServicePresenter.StopRefreshService()
        End If
    End Sub

#End Region
End Class
