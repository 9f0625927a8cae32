''' <summary>
''' Handles one copy-processor message; an implementer can hand back its reply by assigning the
''' ByRef response.
''' </summary>
Public Interface ICopyModelScructureProcessorMessageProcessor
    Sub ProcessMessage(message As CopyModelStructureProcessorMessage, ByRef response As CopyModelStructureProcessorMessageResponse)
End Interface
