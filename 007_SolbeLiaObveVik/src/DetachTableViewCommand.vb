' A command that, when executed, runs the base command's execution and then asks its presenter to
' detach the table view; it starts disabled unless told otherwise.
Namespace SolbeLia.ObveVik
Public Class DetachTableViewCommand
    Inherits DocumentManagerModeCommand

    Public Sub New(ByVal presenter As DocumentManagerModePresenter, Optional ByVal canExecute As Boolean = False)
        MyBase.New(presenter)

        MyBase.CanExecute = canExecute
    End Sub

    Protected Overrides Sub DoExecute(ByVal parameter As Object)
        MyBase.DoExecute(parameter)

        Me.DocumentManagerModePresenter.DetachTableView()
    End Sub
End Class
End Namespace
