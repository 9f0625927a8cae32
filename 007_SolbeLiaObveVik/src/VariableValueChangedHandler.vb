' Handler signature for variable value change events, taking a sender and its event arguments.
Namespace SolbeLia.ObveVik
    Public Delegate Sub VariableValueChangedHandler(sender As Object, e As VariableValueChangedEventArgs)
End Namespace
