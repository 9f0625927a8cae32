' Presenter for a login dialog that only passes its service container to the base.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library


Public Class LoginDialogPresenter
    Inherits PresenterBase
    Public Sub New(ByVal serviceContainer As Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer)

    End Sub

End Class
