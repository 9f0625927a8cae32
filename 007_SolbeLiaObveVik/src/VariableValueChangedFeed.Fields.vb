Namespace SolbeLia.ObveVik

    Partial Public Class VariableValueChangedFeed

        Private ReadOnly _item As Item

    End Class

End Namespace
