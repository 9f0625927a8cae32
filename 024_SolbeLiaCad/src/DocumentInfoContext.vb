''' <summary>
''' Context tag for document info, numbered from None at zero to Copy at three.
''' </summary>
Public Enum DocumentInfoContext
    None
    Online
    Offline
    Copy
End Enum
