''' <summary>
''' State of a processor
''' </summary>
Public Enum ProcessorState    
    ''' <summary>
    ''' The processor has not been started.
    ''' </summary>
    Idle

    ''' <summary>
    ''' The processor is currently processing
    ''' </summary>
    Processing

    ''' <summary>
    ''' The processor terminated all jobs
    ''' </summary>
    Finished
End Enum
