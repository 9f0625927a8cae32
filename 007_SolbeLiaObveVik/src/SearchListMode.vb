' Three list states: Closed is zero, DropDown is one and Search is two.
Namespace SolbeLia.ObveVik
    Public Enum SearchListMode
        Closed = 0
        DropDown = 1
        Search = 2
    End Enum
End Namespace
