''' <summary>
''' CreateSequencer returns Nothing when no sequencer matches the key, so check the result.
''' Valid keys come from the descriptors returned by GetAvailableSequencers.
''' </summary>
Public Interface IApplicationSequencerFactory

    ''' <summary>
    ''' Initializes the factory.
    ''' </summary>
    Sub Initialize()

    ''' <summary>
    ''' Gets the list of sequencer descriptors.
    ''' </summary>
    ''' <returns>
    ''' An array of available sequencer descriptors.
    ''' </returns>
    Function GetAvailableSequencers() As IApplicationSequencerDescriptor()

    ''' <summary>
    ''' Creates a sequencer.
    ''' </summary>
    ''' <param name="key">
    ''' Specifies the descriptor's key.
    ''' </param>
    ''' <returns>
    ''' Reference to a sequencer instance or NULL (Nothing) if no sequencer could be create for the
    ''' descriptor's key.
    ''' </returns>
    ''' <allow-null name="Function" />
    Function CreateSequencer(key As String) As IApplicationSequencer

End Interface
