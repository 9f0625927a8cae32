' A help command tab holding one parented HelpMenu, the variant with diagnostics and usage
' reporting.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Public Class HelpTab
  Inherits ApplicationMenuItem

  Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
    MyBase.New(parent, applicationPresenter)
    Me.Children.Add(New HelpMenu(Me, applicationPresenter))
    MyBase.CanExecute = True
  End Sub

End Class
