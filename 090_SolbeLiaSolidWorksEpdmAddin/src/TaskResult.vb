''' <summary>
''' Two-value task outcome, with Failed as the zero default.
''' </summary>
Public Enum TaskResult
    Failed = 0
    DoneOk
End Enum
