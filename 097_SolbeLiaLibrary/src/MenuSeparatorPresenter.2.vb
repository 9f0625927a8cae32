' A menu item presenter that adds nothing to its base and is built only from a service container.
Imports SolbeLia.Interfaces.Application

Public Class MenuSeparatorPresenter : Inherits MenuItemPresenterBase

#Region "ConstructorsDestructors"

    Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub

#End Region

End Class
