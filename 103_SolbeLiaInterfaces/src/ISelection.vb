''' <summary>
'''    Interface for a selection in the CAD system
''' </summary>
Public Interface ISelection

    Event ParameterValueChanged As EventHandler(Of ParameterValueChangedEventArgs)

    ''' <summary>
    ''' Provides information about the current selection.
    ''' </summary>
    ReadOnly Property Info As ISelectionInfo

    ''' <summary>
    ''' Uses the same ConfigurationBehavior values as ISelectedItemProxy.Behavior.
    ''' </summary>
    Property Behavior As ConfigurationBehavior

    ''' <summary>
    ''' Returned as arrays rather than the collection types IDocumentDataAdapter uses.
    ''' </summary>
    ReadOnly Property Features As IFeatureInfo()

    ReadOnly Property Configurations As IConfigurationInfo()

    ReadOnly Property ReferencedConfiguration As IConfigurationInfo

    ''' <summary>
    ''' The single-argument ParameterValue and Parameter members work in this configuration.
    ''' </summary>
    ReadOnly Property ReferencedConfigurationName As String

    ''' <summary>
    '''    Gets/sets the value of the specified parameter in the
    '''    referenced configuration.
    ''' </summary>
    Property ParameterValue(ByVal parameterPath As String) As ParameterValue

    ''' <summary>
    ''' ConfigurationExists and ParameterExists let a caller test a name or path before using the
    ''' indexers.
    ''' </summary>
    Function ConfigurationExists(ByVal configurationName As String) As Boolean

    Function ParameterExists(ByVal parameterPath As String) As Boolean

    ''' <summary>
    '''    Gets an IParameter instance refering to a parameter in the
    '''    referenced configuration.
    ''' </summary>
    Default ReadOnly Property Parameter(ByVal parameterPath As String) As IParameter

    ''' <summary>
    '''    Gets/sets the value of the specified parameter in the
    '''    specified configuration
    ''' </summary>
    Property ParameterValue(ByVal parameterPath As String, ByVal configurationName As String) As ParameterValue

    ''' <summary>
    '''    Gets an IParameter instance refering to a parameter in the
    '''    specified configuration
    ''' </summary>
    Default ReadOnly Property Parameter(ByVal parameterPath As String, ByVal configurationName As String) As IParameter
End Interface
