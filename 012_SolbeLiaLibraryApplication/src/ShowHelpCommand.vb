Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
Public Class ShowHelpCommand
    Inherits ApplicationMenuItem
    ''' <summary>
    ''' Initializes a new instance to a new instance of the presenter.
    ''' </summary>
    ''' <param name="parent">Represents the root command group.</param>
    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)
        ' Evaluated once at construction. Later changes in help availability do not update
        ' CanExecute.
        Me.CanExecute = applicationPresenter.Application.CanShowHelp()
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        ApplicationPresenter.Application.ShowHelp()
    End Sub
End Class
End Namespace
