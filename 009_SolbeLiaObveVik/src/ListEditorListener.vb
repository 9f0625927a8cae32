' Base class for list-editor listeners that raise ListChanged through an overridable hook and
' follow the standard dispose pattern; the base Dispose only records disposal.
Namespace SolbeLia.ObveVik
Public MustInherit Class ListEditorListener
    Implements IDisposable
    Public Event ListChanged As EventHandler
    Protected Overridable Sub OnListChanged(e As EventArgs)
        RaiseEvent ListChanged(Me, e)
    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag makes repeated Dispose calls do nothing.
        If Not disposedValue Then
            disposedValue = True
        End If
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(disposing:=True)
        GC.SuppressFinalize(Me)
    End Sub

    Private disposedValue As Boolean
End Class
End Namespace
