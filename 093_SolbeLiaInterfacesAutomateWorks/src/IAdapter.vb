''' <summary>
''' The connection part of an adapter: the state of its connection and the id of the process it
''' is connected to.
''' </summary>
Public Interface IAdapter
    Inherits IDisposable

    ReadOnly Property ProcessId As Integer
    ReadOnly Property ConnectionState As ConnectionState

End Interface
