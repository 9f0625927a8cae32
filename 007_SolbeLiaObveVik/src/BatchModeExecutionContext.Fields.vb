Namespace SolbeLia.ObveVik

    Partial Public Class BatchModeExecutionContext

        Private _selections As IEnumerable(Of Item)
        Private _bomRow As BomRow
        Private _item As Item

    End Class

End Namespace
