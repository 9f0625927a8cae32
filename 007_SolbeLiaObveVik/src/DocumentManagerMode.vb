' Abstract mode whose errors are passed to the application presenter's notifications, with OnError
' completing only once that notification has been awaited.
Imports System
Imports SolbeLia.Interfaces
Imports SolbeLia.Library.PropertyHandling

Namespace SolbeLia.ObveVik

   Public MustInherit Class DocumentManagerMode : Inherits SolbeLia.ObveVik.ModeBase

      Protected Overrides Async Function OnError(ByVal newError As Exception) As System.Threading.Tasks.Task
         Await Me.Application.Presenter.Notifications.Notify(newError)
      End Function



   End Class
End Namespace
