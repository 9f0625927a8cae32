''' <summary>
''' Delegate signature for handlers that receive the sender and ParameterDeletedEventArgs data.
''' </summary>
Friend Delegate Sub ParameterDeletedEventHandler(sender As Object, e As ParameterDeletedEventArgs)
