' Shared routed commands for adding and removing directory name definition items.
Imports System.Windows.Input

Public Class DirectoryNameDefinitionCommands
    Public Shared ReadOnly AddDefinitionElement As New RoutedCommand
    Public Shared ReadOnly DeleteSelectedDefinitionElement As New RoutedCommand

End Class
