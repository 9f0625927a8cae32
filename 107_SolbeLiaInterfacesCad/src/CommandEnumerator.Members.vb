Partial Public MustInherit Class CommandEnumerator

    Private disposedValue As Boolean

    Public MustOverride ReadOnly Property Current As Command Implements IEnumerator(Of Command).Current

    Protected MustOverride ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current

    Public MustOverride Function MoveNext() As Boolean Implements IEnumerator.MoveNext

    Protected MustOverride Sub Reset() Implements IEnumerator.Reset

End Class
