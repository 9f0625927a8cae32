' A help menu with two constructors. Built under a parent, it lists diagnostics, help and about
' commands in that order, and reports help and about executions to usage handlers. Built without a
' parent, as ApplicationPresenter does, it holds only about and help commands and has no usage
' handlers.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Public Class HelpMenu
  Inherits ApplicationMenuItem

  Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
    MyBase.New(parent, applicationPresenter)
    Dim helpCommand = New ShowHelpCommand(Me, applicationPresenter)
    AddHandler helpCommand.Executed, AddressOf UsageProxy.ProfileEditor.CommandTabs.Help
    Dim diagnosticsWindowCommand = New ShowDiagnosticsWindowCommand(Me, applicationPresenter)
    Me.Children.Add(diagnosticsWindowCommand)
    Me.Children.Add(helpCommand)
    Dim aboutDialogCommand = New ShowAboutDialogCommand(Me, applicationPresenter)
    AddHandler aboutDialogCommand.Executed, AddressOf UsageProxy.ProfileEditor.CommandTabs.About
    Me.Children.Add(aboutDialogCommand)
    MyBase.CanExecute = True
  End Sub

  Public Sub New(applicationPresenter As IApplicationPresenter)
    MyBase.New(applicationPresenter, "MainUserInterface.SolidWorksHelpMenu")
    ' This is qualified to the library class. The unqualified name in the other constructor
    ' resolves to this project's subclass, which has its own help topic.
    Me.Children.Add(New SolbeLia.Library.Application.ShowAboutDialogCommand(Me, applicationPresenter))
    Me.Children.Add(New ShowHelpCommand(Me, applicationPresenter))
    MyBase.CanExecute = True
  End Sub

End Class
