''' <summary>
''' Declares undoable commands that link to a parent and child command, and a service that keeps a
''' list of commands.
''' </summary>
Public Interface ICommand
    Property Parent As ICommand 'as stack
    Property Child As ICommand
    Sub Undo()
    Sub Execute()
End Interface

Public Interface ICommandExecutionService
    ReadOnly Property Commands As Generic.List(Of ICommand)
    Sub Add(ByVal command As ICommand)
    Sub Remove(ByVal command As ICommand)
End Interface
