#Region " Imports "

Imports System.Windows

#End Region ' Imports


''' <summary>
''' Base class for creating attached property to be used as trap all unhandled exceptions.
''' </summary>
Public MustInherit Class UnhandledExceptionHandler

    Inherits DependencyObject

    Implements IDisposable


#Region " Disposal "

    ' To detect redundant calls
    Private disposedValue As Boolean = False

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' This guard makes repeated Dispose calls harmless, so each handler is removed at most
        ' once.
        If Not Me.disposedValue Then
            If disposing Then

                ' Release any managed resources
                RemoveHandler Me.Dispatcher.UnhandledException, AddressOf Me.HandleDispatcherUnhandledException
                ' The dispatcher holds a reference to this instance until both handlers are
                ' removed, which keeps it alive.
                RemoveHandler Me.Dispatcher.UnhandledExceptionFilter, AddressOf Me.UnhandledExceptionFilterHandler

            End If

            ' Release any unmanaged resources

        End If
        Me.disposedValue = True
    End Sub

    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        ' No finalizer is declared here, so this only matters for a derived class that adds
        ' one.
        GC.SuppressFinalize(Me)
    End Sub


#End Region ' Disposal


#Region " Construction "

    ''' <summary>
    ''' Subscribes to the dispatcher of the thread that created this object, so only exceptions
    ''' raised on that thread reach these handlers.
    ''' </summary>
    Public Sub New()
        AddHandler Threading.Dispatcher.CurrentDispatcher.UnhandledExceptionFilter, AddressOf Me.UnhandledExceptionFilterHandler
        AddHandler Threading.Dispatcher.CurrentDispatcher.UnhandledException, AddressOf Me.HandleDispatcherUnhandledException
    End Sub

#End Region ' Construction


#Region " Methods "

    Private Sub UnhandledExceptionFilterHandler(ByVal sender As Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionFilterEventArgs)
        ' When RequestCatch is False the dispatcher skips UnhandledException and the exception
        ' propagates uncaught.
        e.RequestCatch = Me.FilterException(e.Exception)
    End Sub

    ''' <summary>
    ''' Handles exceptions at dispatcher level.
    ''' </summary>
    ''' <param name="sender">Event sender.</param>
    ''' <param name="e">Event arguments.</param>
    ''' <remarks>
    ''' Now when I have to adjust the handling in future, I will only need to
    ''' recompile and re-deploy the Handler.dl and not the entire WPF app
    ''' </remarks>
    Private Sub HandleDispatcherUnhandledException(ByVal sender As Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs)
        ' Leaving Handled False lets the exception end the dispatcher loop as usual.
        e.Handled = Me.HandleException(e.Exception)
    End Sub

    ''' <summary>
    ''' User handling of unhandled exceptions in teh ui thread.
    ''' </summary>
    ''' <param name="ex">An exception.</param>
    ''' <returns>True if the unhandled exception propagated further by default.</returns>
    Protected Overridable Function FilterException(ByVal ex As Exception) As Boolean
        ' By default every exception is passed on to HandleException.
        Return True
    End Function

    ''' <summary>
    ''' User handling of unhandled exceptions in the ui thread.
    ''' </summary>
    ''' <param name="ex">An exception.</param>
    ''' <returns>True if the exception is considred handled.</returns>
    Protected Overridable Function HandleException(ByVal ex As Exception) As Boolean
        ' By default every exception is left unhandled.
        Return False
    End Function


#End Region ' Methods

End Class
