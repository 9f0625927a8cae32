Imports System
Imports System.Windows.Input

''' <summary>
''' Interface definition for a ICommandSink.
''' </summary>
''' <remarks>
''' http://msdn.microsoft.com/en-us/magazine/dd419663.aspx is good read about command pattern in WPF.
''' </remarks>
Public Interface ICommandSink
	''' <summary>
	''' Registers a new command with a command sink
	''' </summary>
	''' <param name="command">The <see cref="ICommand"/> to register</param>
	''' <param name="execute">The <see cref="Action"/> to execute</param>
	''' <param name="canExecute">The <see cref="Predicate"/> which determines if the command can execute</param>
	Sub RegisterCommand(command As ICommand, execute As System.Action(Of Object), canExecute As System.Predicate(Of Object))
	''' <summary>
	''' Unregisters an existing command with a command sink
	''' </summary>
	''' <param name="command">The <see cref="ICommand"/> to unregister</param>
	Sub UnregisterCommand(command As ICommand)
	''' <summary>
	''' Executes an existing command
	''' </summary>
	''' <param name="command">The <see cref="ICommand"/> to execut</param>
	''' <param name="parameter">The parameter which is passed to the <see cref="Action"/> to execute </param>
	Sub ExecuteCommand(command As ICommand, parameter As Object, ByRef handled as Boolean)
	''' <summary>
	''' Evaluates if a command can currently execute
	''' </summary>
	''' <param name="command">The <see cref="ICommand"/> to evaluate</param>
	''' <param name="parameter">The parameter which is passed to the <see cref="Predicate"/> to evaluate </param>
	''' <returns>True if command can be executed, false otherwise</returns>
	Function CanExecuteCommand(command As ICommand, parameter As Object, ByRef handled as Boolean) As Boolean

End Interface
