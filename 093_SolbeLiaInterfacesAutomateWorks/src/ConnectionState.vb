''' <summary>
''' Lists connection states; ConnectedToObject and ConnectedViaProcess are extra names for values 1
''' and 2.
''' </summary>
Public Enum ConnectionState
    Disconnected = 0
    ConnectedToRunningInstance = 1
    ConnectedToNewInstance = 2
    ConnectedToObject = ConnectedToRunningInstance
    ConnectedViaProcess = ConnectedToNewInstance
End Enum
