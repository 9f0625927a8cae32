' Routes the creating thread's dispatcher unhandled exceptions to overridable hooks.
' FilterException decides whether the dispatcher catches an exception at all, and only for caught
' ones does HandleException decide whether it counts as handled. The defaults catch everything but
' handle nothing, so exceptions still propagate until a subclass overrides them. Dispose detaches
' both handlers.
Imports System.Windows

Imports System.Windows.Threading

Public MustInherit Class UnhandledExceptionHandler
    Inherits DependencyObject
    Implements IDisposable
    Public Sub New()
        ' Dispatcher belongs to the thread constructing the instance, so only exceptions on that
        ' thread reach these hooks.
        AddHandler Dispatcher.UnhandledExceptionFilter, AddressOf UnhandledExceptionFilterHandler
        AddHandler Dispatcher.UnhandledException, AddressOf DispatcherUnhandledExceptionHandler
    End Sub

    Private Sub UnhandledExceptionFilterHandler(sender As Object, e As DispatcherUnhandledExceptionFilterEventArgs)
        e.RequestCatch = FilterException(e.Exception)
    End Sub
    Private Sub DispatcherUnhandledExceptionHandler(sender As Object, e As DispatcherUnhandledExceptionEventArgs)
        e.Handled = HandleException(e.Exception)
    End Sub
    Protected Overridable Function FilterException(ex As Exception) As Boolean
        Return True
    End Function
    Protected Overridable Function HandleException(ex As Exception) As Boolean
        Return False
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' To detect redundant calls

    ''' <summary>
    ''' Handlers are removed only on an explicit Dispose; the flag is set either way, so a second
    ''' call does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                RemoveHandler Dispatcher.UnhandledException, AddressOf DispatcherUnhandledExceptionHandler
                RemoveHandler Dispatcher.UnhandledExceptionFilter, AddressOf UnhandledExceptionFilterHandler

            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
