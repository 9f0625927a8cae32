' A menu command, enabled at construction, that passes the job of showing help to the application
' model.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Public Class ShowHelpCommand
  Inherits SolbeLia.Library.MenuItemPresenterBase

  Private _applicationPresenter As IApplicationPresenter

  Public Sub New(ByVal parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
    MyBase.New(parent, 3)
    Me.CanExecute = True
    _applicationPresenter = applicationPresenter
  End Sub

  Public ReadOnly Property ApplicationPresenter As IApplicationPresenter
    Get
      Return _applicationPresenter
    End Get
  End Property

  Protected Overrides Sub DoExecute(parameter As Object)
    MyBase.DoExecute(parameter)
    _applicationPresenter.Application.ShowHelp()
  End Sub

  ''' <summary>
  ''' The returned page anchor names this command's own entry in the toolbar commands help.
  ''' </summary>
  Protected Overrides Function GetHelpTopic() As String
    Return "toolbar_commands.htm#ShowHelpCommand"
  End Function

End Class
