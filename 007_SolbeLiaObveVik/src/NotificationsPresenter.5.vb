' Declares NotificationsPresenter as a PresenterBase subclass, with no members of its own in this
' declaration.
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
Public Class NotificationsPresenter
    Inherits PresenterBase

End Class
End Namespace
