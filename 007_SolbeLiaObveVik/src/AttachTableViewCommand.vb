' Command that asks its presenter to attach the table view, with executability set once when it is
' constructed.
Namespace SolbeLia.ObveVik
Public Class AttachTableViewCommand
    Inherits DocumentManagerModeCommand

    Public Sub New(ByVal presenter As DocumentManagerModePresenter, Optional ByVal canExecute As Boolean = False)
        MyBase.New(presenter)

        ' The default is False, so the command starts disabled unless a caller passes True.
        MyBase.CanExecute = canExecute
    End Sub

    Protected Overrides Sub DoExecute(ByVal parameter As Object)
        ' The attach runs only if the base step returns without throwing.
        MyBase.DoExecute(parameter)

        ' Only InvalidOperationException is traced and swallowed; any other exception leaves the
        ' command.
        Try
            Me.DocumentManagerModePresenter.AttachTableView()
        Catch ex As InvalidOperationException
            Trace.WriteLine(ex.Message)
        End Try
    End Sub
End Class
End Namespace
