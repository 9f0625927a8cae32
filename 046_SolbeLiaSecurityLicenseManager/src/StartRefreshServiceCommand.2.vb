''' <summary>
''' Starts only the License Refresh Service through the parent presenter, leaving the Network
''' License Manager service untouched.
''' </summary>
Public Class StartRefreshServiceCommand
    Inherits ServicePresenterCommand

#Region "Construction"

    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Start Service", "Start License Refresh Service")
    End Sub

#End Region

#Region "Execute"

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        'Start the LRS Service
        ServicePresenter.StartRefreshService(False)
    End Sub

#End Region
End Class
