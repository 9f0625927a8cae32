''' <summary>
''' A disposable object that tells whether it has been disposed.
''' </summary>
Public Interface IDisposableObject
    Inherits IDisposable

    ReadOnly Property IsDisposed As Boolean
End Interface
