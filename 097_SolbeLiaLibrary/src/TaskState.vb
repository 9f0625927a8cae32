''' <summary>
''' Marks whether a task has just started or has completed.
''' </summary>
Public Enum TaskState
    Starting
    Completed
End Enum
