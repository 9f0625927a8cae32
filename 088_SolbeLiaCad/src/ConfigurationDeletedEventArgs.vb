''' <summary>
''' Delegate signature for handlers that receive the sender and ConfigurationDeletedEventArgs data.
''' </summary>
Friend Delegate Sub ConfigurationDeletedEventHandler(sender As Object, e As ConfigurationDeletedEventArgs)
