Imports System.Windows.Input

''' <summary>
''' Single shared instances, so every binding and input gesture refers to the same command
''' objects.
''' </summary>
Public Class DataTableEditorCommands

  ''' <summary>
  '''  Commits any pending change and applies them to the appropriate datasource.
  ''' </summary>
  Public Shared ReadOnly CommitChanges As New RoutedCommand

  ''' <summary>
  ''' Discards any pending change.
  ''' </summary>
  Public Shared ReadOnly DiscardChanges As New RoutedCommand

End Class
