''' <summary>
''' Inherits IDisposable, so every task, worker and mode that implements it must be disposed.
''' </summary>
Public Interface ICancellable
    Inherits IDisposable

    ''' <summary>
    ''' Gets a value to determine if the object is working.
    ''' </summary>
    ReadOnly Property IsWorking As Boolean

    ''' <summary>
    ''' Gets a value to determine if the work has been canceled.
    ''' </summary>
    ReadOnly Property IsCanceled As Boolean

    ''' <summary>
    ''' Cancels the work.
    ''' </summary>
    Sub Cancel()

End Interface
