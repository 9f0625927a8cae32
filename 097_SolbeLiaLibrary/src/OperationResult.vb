''' <summary>
''' Outcome of an operation: waiting for another proxy, success, or exception.
''' </summary>
Public Enum OperationResult
    WaitingForAnotherProxy
    [Success]
    [Exception]
End Enum
