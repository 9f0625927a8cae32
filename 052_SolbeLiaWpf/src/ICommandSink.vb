Imports System.Windows.Input

''' <summary>
''' Maps commands to execute and can-execute handlers for a control.
''' </summary>
Public Interface ICommandSink
    ''' <summary>
    ''' Registers a command with its execute and can-execute handlers
    ''' </summary>
    Sub RegisterCommand(ByVal command As ICommand, ByVal execute As Action(Of Object), ByVal canExecute As Predicate(Of Object))
    Sub UnregisterCommand(ByVal command As ICommand)
    ''' <summary>
    ''' handled is passed by reference, so a change made inside reaches the caller.
    ''' </summary>
    Sub ExecuteCommand(ByVal command As ICommand, ByVal parameter As Object, ByRef handled As Boolean)
    Function CanExecuteCommand(ByVal command As ICommand, ByVal parameter As Object, ByRef handled As Boolean) As Boolean
End Interface
