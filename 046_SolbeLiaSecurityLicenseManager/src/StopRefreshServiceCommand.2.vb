''' <summary>
''' Stops only the License Refresh Service through the parent presenter, leaving the Network License
''' Manager service as it is.
''' </summary>
Public Class StopRefreshServiceCommand
    Inherits ServicePresenterCommand

#Region "Construction"

    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Stop Service", "Stop License Refresh Service")
    End Sub

#End Region

#Region "Execute"

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        'Stop the LRS Service
        ServicePresenter.StopRefreshService()
    End Sub

#End Region
End Class
