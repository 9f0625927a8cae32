''' <summary>
''' Pairs a processor event with an untyped payload; the receiver must know which payload type
''' each event carries.
''' </summary>
Public Class CopyModelStructureProcessorMessage

	''' <summary>
	''' Get/set ProcessorEvent
	''' </summary>
	Public Property ProcessorEvent As CopyModelStructureProcessorEvent

	''' <summary>
	''' Get/set Data
	''' </summary>
	Public Property Data As Object

End Class

''' <summary>
''' Reply to a message for the same event; Argument holds the answer.
''' </summary>
Public Class CopyModelStructureProcessorMessageResponse

	''' <summary>
	''' Get/set ProcessorEvent
	''' </summary>
	Public Property ProcessorEvent As CopyModelStructureProcessorEvent

	''' <summary>
	''' Get/set Argument
	''' </summary>
	Public Property Argument As Object

   End Class
