' Plugs WorkerCommandTabs, built with this presenter, into ApplicationPresenter as the
' application's command tabs.
Imports SolbeLia.Interfaces.Application

Public Class WorkerApplicationPresenter
 Inherits ApplicationPresenter

 Public Sub New(ByVal application As Application)
  MyBase.New(application)
 End Sub

 Public Overrides Function CreateCommandTabs() As IMenuItemPresenter
  Return New WorkerCommandTabs(Me)
 End Function

End Class
