' Four states, from Unknown as zero through Init and Loading to Complete as three.
Namespace SolbeLia.ObveVik
    Public Enum UpdateState
        Unknown = 0
        Init = 1
        Loading = 2
        Complete = 3
    End Enum
End Namespace
