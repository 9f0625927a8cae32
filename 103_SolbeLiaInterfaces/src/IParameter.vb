''' <summary>
''' Interface for a parameter in a document
''' </summary>
Public Interface IParameter

    ''' <summary>
    ''' Provides information for this parameter
    ''' </summary>
    ReadOnly Property Info As IParameterInfo

    ''' <summary>
    ''' The configuration this parameter refers to
    ''' </summary>
    ReadOnly Property Configuration As IConfigurationInfo

    ''' <summary>
    '''  Gets/sets the value of the parameter
    ''' </summary>
    Property Value As ParameterValue

End Interface
