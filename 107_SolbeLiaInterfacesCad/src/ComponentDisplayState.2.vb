''' <summary>
''' Values that the nullable ComponentDisplayState of a document reference can take, with Unknown as
''' its own member.
''' </summary>
Public Enum ComponentDisplayState
    Resolved
    Suppressed
    Lightweight
    Unknown
End Enum
