' Stands in for System.Windows.Input.RoutedCommand of WPF's PresentationCore where the runtime has no WPF (Mono), as a
' shell: a command object that command sinks register their callbacks under. There is no element tree to route it
' through, so by itself it can't execute and does nothing.
Namespace System.Windows.Input

    Public Class RoutedCommand
        Implements ICommand

        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        Private Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return False
        End Function

        Private Sub Execute(parameter As Object) Implements ICommand.Execute
        End Sub

    End Class

End Namespace
