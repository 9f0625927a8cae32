''' <summary>
''' Command presenter whose execution runs an optional callback between the executing and executed
''' notifications. Without a callback, executing still raises both notifications.
''' </summary>
Public Class SimpleCommand
    Inherits CommandPresenterBase

    ' fields
    Private ReadOnly _onExecuted As Action

    ' constructors
    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer,
                   Optional onExecuted As Action = Nothing)

        MyBase.New(serviceContainer)
        Me._onExecuted = onExecuted

    End Sub

    ' methods
    Protected Overrides Sub DoExecute(parameter As Object)

        MyBase.OnExecuting(EventArgs.Empty)

        If Me._onExecuted IsNot Nothing Then

            Me._onExecuted.Invoke()

        End If

        MyBase.OnExecuted(EventArgs.Empty)

    End Sub

End Class
