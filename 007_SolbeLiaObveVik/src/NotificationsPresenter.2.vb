' A notifications presenter that adds no members here to PresenterBase.
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
Public Class NotificationsPresenter
    Inherits PresenterBase

End Class
End Namespace
