Namespace SolbeLia.ObveVik

    Partial Public Class MakeIndependentPreExecutioncontext

        Private _selections As IEnumerable(Of Item)
        Private _bomrows As IEnumerable(Of BomRow)

    End Class

End Namespace
