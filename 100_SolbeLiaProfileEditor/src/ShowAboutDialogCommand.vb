' The library's about command, specialized only to point its help topic at the about entry of the
' toolbar commands page.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

Public Class ShowAboutDialogCommand
  Inherits SolbeLia.Library.Application.ShowAboutDialogCommand

  Public Sub New(ByVal parent As MenuItemPresenterBase, applicationPresenter As IApplicationPresenter)
    MyBase.New(parent, applicationPresenter)
  End Sub

  Protected Overrides Function GetHelpTopic() As String
    Return "toolbar_commands.htm#ShowAboutDialogCommand"
  End Function

End Class
