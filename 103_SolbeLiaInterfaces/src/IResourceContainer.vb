' Exposes a WPF ResourceDictionary of resources held by the implementer.
Imports System.Windows

Public Interface IResourceContainer

    ReadOnly Property Resources() As ResourceDictionary

End Interface
