' Five step states, numbered zero to four: NotStarted, Running, Completed, Skipped and Failed.
Namespace SolbeLia.ObveVik
    Public Enum BatchProcessStepStatus
        NotStarted = 0
        Running = 1
        Completed = 2
        Skipped = 3
        Failed = 4
    End Enum
End Namespace
