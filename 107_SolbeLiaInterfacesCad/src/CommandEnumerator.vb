' Implements the dispose pattern for an enumerator of Command values, recording completion in
' disposedValue.
Imports SolidWorks.Interop.swconst

Partial Public MustInherit Class CommandEnumerator
    Implements IEnumerator(Of Command)

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Disposal has already run, so the garbage collector skips finalizing this object.
        GC.SuppressFinalize(Me)
    End Sub
End Class
