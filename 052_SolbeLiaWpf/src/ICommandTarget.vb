''' <summary>
''' Implemented by controls that expose the ICommandSink holding their command handlers.
''' </summary>
Public Interface ICommandTarget
    ''' <summary>
    ''' Gets the command sink for your control
    ''' </summary>
    ReadOnly Property CommandSink() As ICommandSink
End Interface
