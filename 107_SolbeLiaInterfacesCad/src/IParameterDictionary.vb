' Indexed lookup of a document's parameters by parameter info and configuration, with its disposal
' state reported.
Imports System.ComponentModel

Public Interface IParameterDictionary
    Inherits IDisposable, INotifyPropertyChanged, IDisposableObject

    ReadOnly Property Document As IDocument
    ReadOnly Property IsDisposed As Boolean

    Default ReadOnly Property Item(ByVal parameterInfo As IParameterInfo, ByVal configuration As IConfiguration) As IParameter
End Interface
