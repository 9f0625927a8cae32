' Builds a navigation group holding one item that switches the application to its home mode. The
' mode's descriptor is found among the application's available modes by its type.
Imports SolbeLia.Library.Application
Imports SolbeLia.Interfaces.Application

Public Class NavigateGroup
    Inherits ApplicationMenuItem

    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)

        Dim homeModeDescriptor As IApplicationModeDescriptor = applicationPresenter.Application.AvailableModes.Item(GetType(AutomateWorksHomeMode))
        ' No activation arguments are passed; the cast gives Nothing the array type that the
        ' parameter expects.
        Children.Add(New ActivateModeMenuItem(Me, applicationPresenter, homeModeDescriptor, CType(Nothing, Object())))
        CanExecute = True
    End Sub

End Class
