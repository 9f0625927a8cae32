' Builds the help menu entries: a tab holding one HelpMenu, whose children are a help command and
' an about-dialog command. ShowHelpCommand asks the application to show help when executed. Every
' item sets CanExecute to True, so all are always enabled.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik
    Public Class HelpTab
        Inherits ApplicationMenuItem
        Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
            MyBase.New(parent, applicationPresenter)
            ' The tab's only child is built with the two-argument HelpMenu constructor, so help
            ' comes before about.
            Me.Children.Add(New HelpMenu(Me, applicationPresenter))

            CanExecute = True
        End Sub


    End Class

    Public Class HelpMenu
        Inherits ApplicationMenuItem

        ''' <summary>
        ''' Invoked by legacy code
        ''' </summary>
        ''' <param name="applicationPresenter"></param>
        Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
            MyBase.New(parent, applicationPresenter)
            ' add commands
            Me.Children.Add(New ShowHelpCommand(Me, applicationPresenter))
            Me.Children.Add(New ShowAboutDialogCommand(Me, applicationPresenter))
            CanExecute = True
        End Sub

        Public Sub New(applicationPresenter As IApplicationPresenter)
            ' Passes a fixed name to the base and adds the same two commands as the other
            ' constructor, in reverse order: about first, then help.
            MyBase.New(applicationPresenter, "MainUserInterface.SolidWorksHelpMenu")
            Me.Children.Add(New ShowAboutDialogCommand(Me, applicationPresenter))
            Me.Children.Add(New ShowHelpCommand(Me, applicationPresenter))
            CanExecute = True
        End Sub
    End Class
    Public Class ShowHelpCommand
        Inherits MenuItemPresenterBase

        Private _applicationPresenter As IApplicationPresenter

        Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
            MyBase.New(parent, 3)

            CanExecute = True
            ' Kept so DoExecute can reach the application at execution time.
            Me._applicationPresenter = applicationPresenter
        End Sub

        Public ReadOnly Property ApplicationPresenter() As IApplicationPresenter
            Get
                Return Me._applicationPresenter
            End Get
        End Property

        Protected Overrides Sub DoExecute(parameter As Object)
            ' The base step runs before the help request.
            MyBase.DoExecute(parameter)
            Me._applicationPresenter.Application.ShowHelp()
        End Sub
    End Class
End Namespace
