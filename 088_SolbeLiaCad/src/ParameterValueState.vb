''' <summary>
''' A value's state; UnInitialized is the default zero.
''' </summary>
Public Enum ParameterValueState
    UnInitialized = 0
    UpToDateWithSource = 1
    ChangedByUser = 2
End Enum
