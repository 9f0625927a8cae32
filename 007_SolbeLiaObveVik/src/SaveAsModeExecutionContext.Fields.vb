Namespace SolbeLia.ObveVik

    Partial Public Class SaveAsModeExecutionContext

        Private _item As Item
        Private _bomRow As BomRow

    End Class

End Namespace
