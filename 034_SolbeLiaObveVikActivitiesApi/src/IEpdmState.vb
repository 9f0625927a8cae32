''' <summary>
''' A named state with an integer Id inherited from IEpdmObject.
''' </summary>
Public Interface IEpdmState
    Inherits IEpdmObject
    ReadOnly Property Name As String
End Interface
