''' <summary>
''' Handler signature for a focus-change request that carries RequestChangeFocusEventArgs.
''' </summary>
Public Delegate Sub RequestChangeFocusEventHandler(ByVal sender As Object, e As RequestChangeFocusEventArgs)
