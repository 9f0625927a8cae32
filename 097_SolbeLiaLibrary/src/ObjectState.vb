''' <summary>
''' Two-value flag telling whether an object is idle or busy working.
''' </summary>
Public Enum ObjectState
    Idle
    Working
End Enum
