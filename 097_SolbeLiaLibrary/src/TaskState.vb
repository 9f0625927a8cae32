''' <summary>
''' Marks whether a task has just started or has completed.
''' </summary>
Public Enum TaskState
    Starting
    Completed
    Executed = Completed
End Enum
