''' <summary>
''' OneTime is zero, so it is the type of any handle whose type is never set.
''' </summary>
Public Enum FileHandleType As Integer
    OneTime = 0
    Stream = 1
End Enum
