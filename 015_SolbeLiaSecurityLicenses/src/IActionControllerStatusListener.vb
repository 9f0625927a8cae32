''' <summary>
''' Callback contract through which an ActivationController reports a status change, passing itself
''' as the sender.
''' </summary>
Public Interface IActionControllerStatusListener
    Sub OnStatusChanged(ByVal sender As ActivationController)
End Interface
