''' <summary>
''' Exposes a read-only ICommandSink, through which commands are registered, executed and checked.
''' </summary>
Public Interface ICommandTarget
	ReadOnly Property CommandSink As ICommandSink
End Interface
