' Builds the application menu presenter: it keeps the ApplicationPresenter it is given and fills
' its children with help, about and exit commands, each built with this menu as parent and that
' same presenter.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

Public Class ApplicationMenu
    Inherits MenuItemPresenterBase
    Private _applicationPresenter As ApplicationPresenter

    Friend Sub New(ByVal applicationPresenter As ApplicationPresenter)
        ' The base constructor reads applicationPresenter.Application, so a Nothing argument
        ' throws here before the field is set.
        MyBase.New(applicationPresenter.Application, "MainUserInterface.ApplicationMenu")
        _applicationPresenter = applicationPresenter
        ' Children holds the items in this order: help, about, exit.
        Children.Add(New ShowHelpCommand(Me, applicationPresenter))
        Children.Add(New ShowAboutDialogCommand(Me, applicationPresenter))
        Children.Add(New ExitApplicationCommand(Me, applicationPresenter))
    End Sub


    Public ReadOnly Property ApplicationPresenter As ApplicationPresenter
        Get
            Return _applicationPresenter
        End Get
    End Property


    ''' <summary>
    ''' Returns the base value unchanged.
    ''' </summary>
    Public Overrides ReadOnly Property LocalizationPath As String
        Get
            Return MyBase.LocalizationPath
        End Get
    End Property
End Class
