''' <summary>
''' A sequencer both observes and publishes IFeed items, so it can relay feeds it receives.
''' GetRequiredParameters may return Nothing, so test it before listing the keys to supply.
''' Initialize throws ArgumentException on unacceptable parameters.
''' </summary>
Public Interface IApplicationSequencer
    Inherits IDisposable, IObserver(Of IFeed), IObservable(Of IFeed)

    ''' <summary>
    ''' Gets a reference to the application that starts the program sequencer.
    ''' </summary>
    ReadOnly Property Application As IApplication

    ''' <summary>
    ''' Initializes the sequencer.
    ''' </summary>
    ''' <param name="parameters">Reference to an array list containing the parameters required by the sequencer.</param>
    ''' <exception cref="ArgumentException" />
    Sub Initialize(parameters As Dictionary(Of String, Object))

    ''' <summary>
    ''' Gets a reference to an array containing required parameters.
    ''' </summary>
    ''' <returns>Reference to an array of <see cref="ApplicationSequencerParameterInfo"/> objects.</returns>
    ''' <remarks>This method may return nothing.</remarks>
    Function GetRequiredParameters() As ApplicationSequencerParameterInfo()

    ''' <summary>
    ''' Establishes an initial connection with the server.
    ''' </summary>
    Sub Start()

    ''' <summary>
    ''' Cancels the initial connection process.
    ''' </summary>
    Sub Cancel()

End Interface
