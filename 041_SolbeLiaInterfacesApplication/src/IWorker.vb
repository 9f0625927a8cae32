''' <summary>
''' Start(async) states explicitly whether the worker runs asynchronously, while Start() leaves
''' that choice to the implementation. The parameter is bracketed because Async is a keyword.
''' </summary>
Public Interface IWorker
    Inherits ICancellable

    ''' <summary>
    ''' Gets the name.
    ''' </summary>
    ReadOnly Property Name As String

    ''' <summary>
    ''' Starts the worker.
    ''' </summary>
    ''' <param name="async">Specifies if the worker runs asynchronously.</param>
    Sub Start([async] As Boolean)

    ''' <summary>
    ''' Starts the worker.
    ''' </summary>
    Sub Start()

    ''' <summary>
    ''' Returns an XML element containing the worker's data.
    ''' </summary>
    Function ToXml() As XElement

End Interface
