Imports System.Windows.Input
Imports System.Diagnostics
Imports System.Windows.Threading
Imports System.ComponentModel
Imports System.Threading

''' <summary>
''' Provides access base implementation for implementing WPF commands.
''' </summary>
Public Class CommandBase
  Implements ICommand, IDisposable, INotifyPropertyChanged

  ''' <summary>
  ''' This captures the dispatcher of the thread that constructs the command. All event
  ''' marshalling goes to that thread, so the command must be created on the UI thread.
  ''' </summary>
  Private _dispatcher As Dispatcher = Dispatcher.CurrentDispatcher
  Private _canExecute As Boolean
  Private _parameter As Object

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  Protected Sub New()
    MyBase.New()
  End Sub

  Private Function ICommand_CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
    ' WPF asks through the interface, and the answer comes from the overridable
    ' VerifyCanExecute.
    Return VerifyCanExecute(parameter)
  End Function
  ''' <summary>
  ''' Represents the method that will handle <see cref="CommandBase.CanExecuteChanged"/> events which occur when command availability is changed.
  ''' </summary>
  Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
  Private Sub ICommand_Execute(ByVal parameter As Object) Implements ICommand.Execute
    DoExecute(parameter)
  End Sub
  ''' <summary>
  ''' Provides access to the <see cref="Dispatcher"/> associated with the object.
  ''' </summary>
  ''' <value><see cref="Dispatcher"/> associated with the object.</value>
  Protected ReadOnly Property Dispatcher As Dispatcher
    Get
      Return _dispatcher
    End Get
  End Property

  ''' <summary>
  ''' Gets or sets a Boolean value that determines whether the command can be executed.
  ''' </summary>
  ''' <value>Boolean value that determines whether the command can be executed.</value>
  Public Property CanExecute As Boolean
    Get
      Return _canExecute
    End Get
    Protected Set(ByVal value As Boolean)
      ' CanExecuteChanged is raised only on a real change. Setting the same value again is
      ' silent.
      Dim canExecuteChanged As Boolean = False
      If Not _canExecute = value Then
        canExecuteChanged = True
      End If
      _canExecute = value
      If canExecuteChanged Then
        OnCanExecuteChanged(EventArgs.Empty)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Gets the data used by the command. If the command does not require data to be passed, this object can be set to a null reference.
  ''' </summary>
  ''' <value>Command's parameter.</value>
  Protected ReadOnly Property Parameter As Object
    Get
      Return _parameter
    End Get
  End Property

  ''' <summary>
  ''' Checks whether the calling thread can access this object.
  ''' </summary>
  ''' <returns><c>True</c> if the calling thread can access this object. Otherwise, <c>false</c>.</returns>
  Protected Function CheckAccess() As Boolean
    ' This compares the threads directly and is true only on the thread that created the
    ' command.
    Return (Thread.CurrentThread Is _dispatcher.Thread)
  End Function

  ''' <summary>
  ''' Defines actions for adding event handlers.
  ''' </summary>
  Protected Overridable Sub AddHandlers()
    ' The base class only traces here. Nothing in this class calls AddHandlers, so derived
    ' classes decide when handlers are attached.
    Trace.WriteLine(String.Format("Adding event handlers to {0}", Me.GetType().Name))
  End Sub

  ''' <summary>
  ''' Defines actions for removing event handlers.
  ''' </summary>
  Protected Overridable Sub RemoveHandlers()
    Trace.WriteLine(String.Format("Removing event handlers from {0}", Me.GetType().Name))
  End Sub

  ''' <summary>
  ''' Raises the <see cref="CommandBase.CanExecuteChanged"/> event by pushing up a request to the <see cref="Dispatcher"/> associated with the object.
  ''' </summary>
  ''' <param name="e">An instance of the <see cref="EventArgs"/> class that contains the event data.</param>
  Protected Overridable Sub OnCanExecuteChanged(ByVal e As EventArgs)
    ' When called from another thread, the event is queued with BeginInvoke and raised later on
    ' the dispatcher thread. The caller does not wait for it.
    If CheckAccess() Then
      RaiseEvent CanExecuteChanged(Me, e)
    Else
      ' The request re-enters through OnCanExecuteChanged, so an override also runs on the
      ' dispatcher thread.
      _dispatcher.BeginInvoke(New Action(Of EventArgs)(AddressOf OnCanExecuteChanged), e)
    End If
  End Sub

  ''' <summary>
  ''' Defines the method to be called when the command is invoked.
  ''' </summary>
  ''' <param name="parameter">Data used by the command.</param>
  Protected Overridable Sub DoExecute(ByVal parameter As Object)
    ' The base only traces. Executing and Executed are never raised here; derived commands raise
    ' them around their own work.
    Trace.WriteLine(String.Format("Executing command {0}", Me.GetType().Name))
  End Sub

  ''' <summary>
  ''' Defines the method that determines whether command can be executed.
  ''' </summary>
  ''' <param name="parameter">Data used by the command.</param>
  ''' <returns><c>True</c> if command can be executed. Otherwise, <c>false</c>.</returns>
  Protected Overridable Function VerifyCanExecute(ByVal parameter As Object) As Boolean
    ' The parameter is ignored, and the CanExecute flag alone decides.
    Return _canExecute
  End Function

  ''' <summary>
  ''' Represents the method that will handle the <see cref="CommandBase.Executing"/> event which occurs before command is executed.
  ''' </summary>
  Public Event Executing As EventHandler
  ''' <summary>
  ''' Raises the executing event.
  ''' </summary>
  ''' <param name="e">An instance of the <see cref="EventArgs"/> class that contains the event data.</param>
  Protected Overridable Sub OnExecuting(ByVal e As EventArgs)
    RaiseEvent Executing(Me, e)
  End Sub

  ''' <summary>
  ''' Represents the method that will handle the <see cref="CommandBase.Executed"/> event which occurs after command is executed.
  ''' </summary>
  Public Event Executed As EventHandler
  ''' <summary>
  ''' Raises the executed event.
  ''' </summary>
  ''' <param name="e">An instance of the <see cref="EventArgs"/> class that contains the event data.</param>
  Protected Overridable Sub OnExecuted(ByVal e As EventArgs)
    RaiseEvent Executed(Me, e)
  End Sub

  ''' <summary>
  ''' Represents the method that will handle the <see cref="CommandBase.PropertyChanged"/> event which occurs when property value is changed.
  ''' </summary>
  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
  Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
    If CheckAccess() Then
      RaiseEvent PropertyChanged(Me, e)
    Else
      ' As with CanExecuteChanged, a property change from a worker thread is queued, not raised
      ' synchronously.
      _dispatcher.BeginInvoke(New Action(Of PropertyChangedEventArgs)(AddressOf OnPropertyChanged), e)
    End If
  End Sub

#Region "IDisposable Support"
  Private disposedValue As Boolean ' To detect redundant calls

  Protected Overridable Sub Dispose(disposing As Boolean)
    ' RemoveHandlers runs at most once, whatever the value of disposing. A repeated Dispose call
    ' does nothing.
    If Not Me.disposedValue Then
      'Dispose managed state (managed objects).
      RemoveHandlers()
    End If
    disposedValue = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    ' SuppressFinalize keeps a finalizer in a derived class from running after explicit
    ' disposal.
    GC.SuppressFinalize(Me)
  End Sub
#End Region
End Class
