' Source of parameters reached by path string. The default indexer returns the parameter info, and
' the Parameter overloads return a parameter either without a configuration name or for a named
' configuration.
Imports System.ComponentModel

Public Interface IParameterSource
    Inherits IDisposable, INotifyPropertyChanged

    ReadOnly Property IsDisposed As Boolean
    Property ConfigurationSpecificity As ConfigurationSpecificity

    Default ReadOnly Property ParameterInfo(ByVal parameterPath As String) As IParameterInfo
    Overloads ReadOnly Property [Parameter](ByVal parameterPath As String) As IParameter
    Overloads ReadOnly Property [Parameter](ByVal parameterPath As String, ByVal configurationName As String) As IParameter
End Interface
