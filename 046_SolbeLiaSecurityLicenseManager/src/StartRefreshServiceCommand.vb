''' <summary>
''' Starts only the License Refresh Service through the parent ServicePresenter, after the base
''' command's execute step runs.
''' </summary>
Public Class StartRefreshServiceCommand : Inherits ServicePresenterCommand
    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Start Service", "Start License Refresh Service")


    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        Me.ServicePresenter.StartRefreshService(False)

    End Sub
End Class
