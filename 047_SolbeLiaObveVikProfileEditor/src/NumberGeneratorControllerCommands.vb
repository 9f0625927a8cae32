' Holds five shared routed commands; the controller binds each one to its execute and can-execute
' handlers.
Imports System.Windows.Input

Public Class NumberGeneratorControllerCommands
    Public Shared ReadOnly SubmitChanges As New RoutedCommand
    Public Shared ReadOnly CreateDatabase As New RoutedCommand
    Public Shared ReadOnly DeleteDatabase As New RoutedCommand
    Public Shared ReadOnly TestGenerator As New RoutedCommand
    Public Shared ReadOnly OpenConnection As New RoutedCommand
End Class
