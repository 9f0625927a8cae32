' Six statuses numbered 0 to 5; New and Error are bracketed because they are keywords.
Namespace SolbeLia.ObveVik
    Public Enum OutputTypeStatus
        [New] = 0
        Pending = 1
        InProgress = 2
        Complete = 3
        CompleteInfo = 4
        [Error] = 5
    End Enum
End Namespace
