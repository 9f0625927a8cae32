''' <summary>
''' Provides methods, properties and events used to interact with the
''' <see cref="ITaskListWorker"/> implementation.
''' </summary>
''' <summary>
''' A worker whose work is the tasks held in its Tasks collection.
''' </summary>
Public Interface ITaskListWorker
    Inherits IWorker


    ''' <summary>
    ''' Gets a reference to a collection containing the list worker's tasks.
    ''' </summary>
    ReadOnly Property Tasks As TaskCollection

End Interface
