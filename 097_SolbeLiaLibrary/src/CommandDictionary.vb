' Maps string names to WPF commands, adding nothing beyond Dictionary.
Imports System.Windows.Input

Public Class CommandDictionary
    Inherits System.Collections.Generic.Dictionary(Of String, System.Windows.Input.ICommand)

End Class
