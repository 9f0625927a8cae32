Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

''' <summary>
''' The application menu: help, about and exit.
''' </summary>
Public Class ApplicationMenu
    Inherits MenuItemPresenterBase

    Friend Sub New(applicationPresenter As ApplicationPresenter)
        MyBase.New(applicationPresenter.Application, "MainUserInterface.ApplicationMenu")
        Children.Add(New ShowHelpCommand(Me, applicationPresenter))
        Children.Add(New ShowAboutDialogCommand(Me, applicationPresenter))
        Children.Add(New ExitApplicationCommand(Me, applicationPresenter))
    End Sub

End Class
