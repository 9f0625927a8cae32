' Four match modes; each Match name is an alias sharing the value of its base member.
Namespace SolbeLia.ObveVik
    Public Enum FindMatchMode
        Equals
        Contains
        StartsWith
        EndsWith
        MatchFull = Equals
        MatchPrefix = StartsWith
        MatchInfix = Contains
        MatchSuffix = EndsWith
    End Enum
End Namespace
