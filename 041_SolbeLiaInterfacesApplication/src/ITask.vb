Imports System
Imports System.Threading.Tasks
Imports System.Xml.Linq


''' <summary>
''' Per its remarks, Execute wraps DoExecute in a try/catch instead of letting exceptions
''' escape. Subscribers receive IFeed items through IObservable.
''' </summary>
Public Interface ITask
    Inherits ICancellable, IObservable(Of IFeed)

    ''' <summary>
    ''' Executes the task.
    ''' </summary>
    ''' <remarks>
    ''' This method should simply wrap the <see cref="DoExecute"/> method within a
    ''' TRY/CATCH block. If the execution is successful, the <see cref="TaskStatus.RanToCompletion"/>
    ''' is returned. If there is an exception, the <see cref="TaskStatus.WorkerFaulted"/> 
    ''' is returned. 
    ''' </remarks>
    Sub Execute()

    ''' <summary>
    ''' Returns an XML element containing the task's data.
    ''' </summary>
    Function ToXml() As XElement

End Interface
