' Adapts a WPF routed UI command to SimpleCommand: executing it runs the base handling, then
' raises the routed command on a fixed target element with no parameter.
Imports System.Windows
Imports System.Windows.Input
Imports SolbeLia.Interfaces.Application

Public Class ApplicationCommand
    Inherits SimpleCommand
    Private _target As UIElement
    Private _command As RoutedUICommand
    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, target As UIElement, command As RoutedUICommand)
        MyBase.New(serviceContainer, Nothing)
        _target = target
        _command = command
        CanExecute = True
    End Sub
    Protected Overrides Sub OnExecuted(e As EventArgs)
        MyBase.OnExecuted(e)
        _command.Execute(Nothing, _target)
    End Sub
End Class
