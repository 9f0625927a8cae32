' Five levels from Info as 0 to Critical as 4; Error is bracketed because it is a keyword.
Namespace SolbeLia.ObveVik
    Public Enum LogLevel
        Info = 0
        Success = 1
        Warning = 2
        [Error] = 3
        Critical = 4
    End Enum
End Namespace
