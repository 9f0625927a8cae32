Public MustInherit Partial Class CommandEnumerator
    Implements System.Collections.Generic.IEnumerator(Of Command)

    ''' <summary>
    ''' Protected, so only derived enumerators can be created.
    ''' </summary>
    Protected Sub New()
    End Sub

    Private disposedValue As Boolean ' To detect redundant calls


    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        ' Set on every call, so a repeated Dispose finds the flag already true.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Dispose has already run, so the runtime is told to skip finalizing this object.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
