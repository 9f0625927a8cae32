' Defines two menu items, a tab and a group, that each pass their parent and application presenter
' to ApplicationMenuItem and then mark themselves executable.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

''' <summary>
''' Always-enabled tab that adds no children of its own.
''' </summary>
Public Class HomeTab
  Inherits ApplicationMenuItem

  Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
    MyBase.New(parent, applicationPresenter)
    ' Set after MyBase.New, since Visual Basic requires the base constructor call to come first.
    MyBase.CanExecute = True
  End Sub

End Class

''' <summary>
''' Built the same way as HomeTab.
''' </summary>
Public Class NavigateGroup
  Inherits ApplicationMenuItem
  Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
    MyBase.New(parent, applicationPresenter)
    MyBase.CanExecute = True
  End Sub
End Class
