' Command presenter that only passes its parent to UserInterfaceElementPresenter.
Namespace SolbeLia.ObveVik
Public Class CommandPresenter
    Inherits UserInterfaceElementPresenter

    Public Sub New(parent As UserInterfaceElementPresenter)
        MyBase.New(parent)
    End Sub
End Class
End Namespace
