''' <summary>
''' Declares the handler signature for events carrying a RequestUserInterfaceEventArgs.
''' </summary>
Public Delegate Sub RequestUserInterfaceEventHandler(ByVal sender As Object, ByVal e As RequestUserInterfaceEventArgs)
