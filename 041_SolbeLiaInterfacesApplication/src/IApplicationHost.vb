''' <summary>
''' The host observes IFeed items through OnNext, OnError and OnCompleted, which lets it
''' subscribe to modes and sequencers that publish feeds. Closing is declared as a plain
''' EventHandler. To cancel, the raiser must pass a CancelEventArgs and the handler must cast to
''' it and set Cancel. SetIdleCallback returns an IDisposable that must be kept. Disposing it
''' removes the callback, and while it is not disposed the callback stays registered. GetService
''' matches IServiceContainer, but the host does not inherit that interface.
''' </summary>
Public Interface IApplicationHost
    Inherits IObserver(Of IFeed) 

    ''' <summary>
    ''' Gets the host type.
    ''' </summary>
    ReadOnly Property HostType As ApplicationHostType

    ''' <summary>
    ''' Gets the handle to the windows which owns application's main window.
    ''' </summary>
    ''' <value>
    ''' A 32-bit integer.
    ''' </value>
    ''' <remarks>
    ''' This is necessary to activate and show dialogs.
    ''' </remarks>
    ReadOnly Property HWnd As Integer

    ''' <summary>
    ''' Called by the application during its initialization.
    ''' </summary>
    ''' <remarks>
    ''' The user interface class should use this method to initialize its services.
    ''' </remarks>
    Sub InitializeServices()

    ''' <summary>
    ''' Called by the application host during its termination.
    ''' </summary>
    ''' <remarks>
    ''' The user interface class should use this method to release and any services.
    ''' </remarks>
    Sub TerminateServices()

    ''' <summary>
    ''' Closes the host.
    ''' </summary>
    Sub Close()

    ''' <summary>
    ''' Event raised when the host is closing. If a handler sets the event data's
    ''' <see cref="System.ComponentModel.CancelEventArgs.Cancel"/> property to TRUE, then the
    ''' application will stop closing.
    ''' </summary>
    Event Closing As EventHandler

    ''' <summary>
    ''' Gets a reference to a service.
    ''' </summary>
    ''' <typeparam name="T">Type of the service.</typeparam>
    ''' <returns>
    ''' A reference to the service or NULL (Nothing) if the requested service does not exist.
    ''' </returns>
    Function GetService(Of T As Class)() As T

    ''' <summary>
    ''' Determines if a mode can be activated.
    ''' </summary>
    ''' <param name="descriptor">Reference to the mode descriptor.</param>
    ''' <returns>
    ''' TRUE if this mode can be activated, FALSE otherwise.
    ''' </returns>
    Function CanActivateMode(descriptor As IApplicationModeDescriptor) As Boolean


    ''' <summary>
    ''' Sets the idle callback.
    ''' </summary>
    ''' <param name="callback">The code to call when the application is idle.</param>
    ''' <returns>
    ''' Reference to an <see cref="IDisposable"/> object that, when disposed, removes the callback
    ''' from the registry.
    ''' </returns>
    Function SetIdleCallback(callback As Action) As IDisposable

End Interface
