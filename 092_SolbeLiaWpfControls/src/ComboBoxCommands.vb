' Exposes one shared routed command, EditTable, for command bindings to reference.
Imports System.Windows
Imports System.Windows.Input

Public Class ComboBoxCommands

    Public Shared ReadOnly EditTable As New RoutedCommand

End Class
