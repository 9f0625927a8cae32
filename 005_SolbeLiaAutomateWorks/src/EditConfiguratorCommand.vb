Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

''' <summary>
''' Edits the steps of the configurator in the link mode.
''' </summary>
Public Class EditConfiguratorCommand
    Inherits ApplicationMenuItem

    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)
    End Sub

    Public Sub New(applicationPresenter As IApplicationPresenter, localizationPath As String)
        MyBase.New(applicationPresenter, localizationPath)
    End Sub

    Protected Overrides Sub UpdateState()
        MyBase.UpdateState()
        CanExecute = True
    End Sub

    ''' <summary>
    ''' Activates the mode that works on the configurator.
    ''' </summary>
    Public Overridable Sub ActivateMode()
        DirectCast(ApplicationPresenter.Application, Application).ActivateLinkMode()
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        ActivateMode()
    End Sub

End Class
