' Exposes one shared RoutedUICommand created without text or gestures.
Imports System.Windows

Public Class MyCommands
    Public Shared ReadOnly MyCommand As New Input.RoutedUICommand
End Class
