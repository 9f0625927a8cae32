' Enumerates two sequence modes: ForEach is stored as 0 and ForAll as 1.
Namespace SolbeLia.ObveVik
    Public Enum NumberSequenceType
        ForEach = 0
        ForAll = 1
    End Enum
End Namespace
