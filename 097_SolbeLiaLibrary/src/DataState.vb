''' <summary>
''' Tracks whether data is unset, matches its source, was edited by the user, or failed.
''' </summary>
Public Enum DataState
    Uninitialized
    UpToDateWithSource
    ChangedByUser
    [Error]
End Enum
