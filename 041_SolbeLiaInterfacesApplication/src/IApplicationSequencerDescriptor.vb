''' <summary>
''' Key is the value passed to IApplicationSequencerFactory.CreateSequencer. Name and
''' Description are display text only.
''' </summary>
Public Interface IApplicationSequencerDescriptor

    ''' <summary>
    ''' Gets the key for the descriptor.
    ''' </summary>
    ''' <value>
    ''' The key.
    ''' </value>
    ReadOnly Property Key() As String

    ''' <summary>
    ''' Gets the workflow sequencer type.
    ''' </summary>
    ReadOnly Property SequencerType() As Type

    ''' <summary>
    ''' Gets the name to display for the sequencer.
    ''' </summary>
    ''' <value>
    ''' The name.
    ''' </value>
    ReadOnly Property Name() As String

    ''' <summary>
    ''' Gets the sequencer's description.
    ''' </summary>
    ReadOnly Property Description() As String

End Interface
