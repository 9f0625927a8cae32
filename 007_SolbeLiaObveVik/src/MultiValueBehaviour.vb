' Three choices, Empty, First and Delimited, for handling several values.
Namespace SolbeLia.ObveVik
    Public Enum MultiValueBehaviour
        Empty
        First
        Delimited
    End Enum
End Namespace
