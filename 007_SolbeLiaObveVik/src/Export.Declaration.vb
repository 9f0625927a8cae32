' Declares Export as an empty abstract class, which can only be inherited.
Namespace SolbeLia.ObveVik

    Public MustInherit Class Export

    End Class

End Namespace
