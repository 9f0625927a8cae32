' Callback contract that receives the list variable proxy whose value changed.
Namespace SolbeLia.ObveVik
    Public Interface IListProxyListener
        Sub OnValueChanged(sender As VariableProxy.ListVariableTypeProxy)
    End Interface
End Namespace
