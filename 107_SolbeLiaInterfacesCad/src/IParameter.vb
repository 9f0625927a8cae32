Imports System.ComponentModel

''' <summary>
''' A parameter value bound to one configuration.
''' </summary>
Public Interface IParameter
    Inherits IDisposable, INotifyPropertyChanged

    ReadOnly Property Info As IParameterInfo

    ReadOnly Property Configuration As IConfiguration

    ''' <summary>
    ''' Value is an Object. Its actual type is given by Info.ParameterDataType.
    ''' </summary>
    Property Value() As Object

    ''' <summary>
    ''' Gets or sets math expression satring for this parameter.
    ''' </summary>
    ''' <remarks>
    ''' By default is Nothing.
    ''' </remarks>
    Property Expression As String

    Sub SetDirty()
End Interface
