''' <summary>
''' Interface for a parameter in a document
''' </summary>
Public Interface IParameterInfo

    ''' <summary>
    ''' The name of this parameter
    ''' </summary>
    ReadOnly Property Name As String

    ''' <summary>
    ''' The full name of this parameter, which includes names of parent features
    ''' </summary>
    ReadOnly Property FullName As String

    ''' <summary>
    ''' The type of this parameter
    ''' </summary>
    ReadOnly Property Type As ParameterType

    ''' <summary>
    ''' The native identifier of this object, if it is exposed by the underlying CAD system.
    ''' </summary>
    ReadOnly Property NativeIdentifier As Object

    ''' <summary>
    ''' The parent feature of this parameter
    ''' </summary>
    ReadOnly Property ParentFeature As IFeatureInfo

    ''' <summary>
    ''' Whether the value depends on the configuration; IParameter.Configuration names the
    ''' configuration a value refers to.
    ''' </summary>
    ReadOnly Property IsConfigurationSpecific As Boolean

End Interface
