''' <summary>
''' Stops only the License Refresh Service through the parent ServicePresenter, after the base
''' command's execute step.
''' </summary>
Public Class StopRefreshServiceCommand : Inherits ServicePresenterCommand
    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Stop Service", "Stop License Refresh Service")


    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        Me.ServicePresenter.StopRefreshService()

    End Sub
End Class
