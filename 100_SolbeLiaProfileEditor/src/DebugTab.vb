' A debug command tab containing a single group of mode activation items.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Public Class DebugTab
  Inherits ApplicationMenuItem

  Public Sub New(ByVal parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
    MyBase.New(parent, applicationPresenter)
    Me.Children.Add(New DebugModesGroup(Me, applicationPresenter))
    MyBase.CanExecute = True
  End Sub

End Class
