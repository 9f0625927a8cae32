' Defines the help tab, which wraps a help menu, and the help menu, which holds the show-help and
' about-dialog commands. HelpMenu has two constructors: one nests it under a parent presenter, and
' the other attaches it by a string key.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Public Class HelpTab
    Inherits ApplicationMenuItem

    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)

        Children.Add(New HelpMenu(Me, applicationPresenter))

        Me.CanExecute = True

    End Sub

End Class

Public Class HelpMenu
    Inherits ApplicationMenuItem

    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)
        Children.Add(New ShowHelpCommand(Me, applicationPresenter))
        Children.Add(New ShowAboutDialogCommand(Me, applicationPresenter))

        Me.CanExecute = True

    End Sub

    ''' <summary>
    ''' Unlike the parent-based constructor, this one adds the about command before the help
    ''' command.
    ''' </summary>
    Public Sub New(applicationPresenter As IApplicationPresenter)
        MyBase.New(applicationPresenter, "MainUserInterface.SolidWorksHelpMenu")

        Children.Add(New ShowAboutDialogCommand(Me, applicationPresenter))
        Children.Add(New ShowHelpCommand(Me, applicationPresenter))
        Me.CanExecute = True

    End Sub

End Class
