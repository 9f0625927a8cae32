' Declares the COM contract of BackgroundWorkerWrapper: a dispatch interface for the events it
' fires and the interface for its methods and properties.
Option Explicit On
Option Strict On
<System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface IBackgroundWorkerWrapperEvents

    ''' <summary>
    ''' Sinks must keep these names and signatures, since the wrapper's events are bound to them by
    ''' name.
    ''' </summary>
    Sub DoWork(ByVal Argument As Object, ByRef Result As Object)
    Sub ProgressChanged(ByVal ProgressPercentage As Integer)
    Sub RunWorkerCompleted(ByVal Result As Object, ByVal Cancelled As Boolean)
End Interface


Public Interface IBackgroundWorkerWrapper

    ReadOnly Property CancellationPending() As Boolean
    ReadOnly Property IsBusy() As Boolean

    Sub ReportProgress(ByVal percentProgress As Integer)
    Sub CancelAsync()
    Sub RunWorkerAsync(ByVal Argument As Object)
End Interface
