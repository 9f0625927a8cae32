''' <summary>
''' Forces two full garbage collections, each followed by waiting for pending finalizers, only when
''' isEnabled is True; with the default argument it does nothing.
''' </summary>
Public Class Garbage
    Public Shared Sub CollectAndWaitForFinalizers(Optional isEnabled As Boolean = False)
        If Not isEnabled Then
            Return
        End If

        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub
End Class
