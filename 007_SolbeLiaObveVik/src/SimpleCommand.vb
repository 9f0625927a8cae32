' Runs the base command execution, then raises its Executed notification with empty event
' arguments.
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
    Public Class SimpleCommand
        Inherits CommandPresenterBase

        Protected Overrides Sub DoExecute(parameter As Object)

            MyBase.DoExecute(parameter)
            Me.OnExecuted(EventArgs.Empty)

        End Sub

    End Class
End Namespace
