Imports System.Collections.Generic

''' <summary>
''' Exposes one worker's tasks, each with its own ExecuteCommand, plus a command that executes
''' them all.
''' </summary>
Public Interface ITaskWorkerPresenter
	Inherits IPresenter

	''' <summary>
	''' Gets the name.
	''' </summary>
	ReadOnly Property Name As String

	''' <summary>
	''' Gets the tasks associated with the worker.
	''' </summary>
	ReadOnly Property Tasks As IEnumerable(Of ITaskPresenter)

	''' <summary>
	''' Gets a reference to the presenter of the command used to execute
	''' the tasks (see <see cref="TaskCommands.ExecuteTasks"/>).
	''' </summary>
	ReadOnly Property ExecuteCommand As ICommandPresenter


End Interface
