Imports SolbeLia.Interfaces.Application

''' <summary>
''' A configuration item in the batch view's list (<see cref="BatchConfigurationItemFrameView"/>).
''' </summary>
Public Class BatchConfigurationItemFrameViewPresenter
    Inherits SolbeLia.Library.PresenterBase

    Public Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub

End Class

''' <summary>
''' A deployment warning in the batch view's list (<see cref="DeploymentWarningFrameView"/>).
''' </summary>
Public Class DeploymentWarningFrameViewPresenter
    Inherits SolbeLia.Library.PresenterBase

    Public Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub

End Class
