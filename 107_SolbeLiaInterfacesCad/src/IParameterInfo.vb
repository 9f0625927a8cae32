''' <summary>
''' Describes one parameter of a feature: its name, path, .NET data type, kind and native
''' identifier, together with its own disposal state.
''' </summary>
Public Interface IParameterInfo
    Inherits IDisposable, IDisposableObject

    ReadOnly Property IsDisposed As Boolean
    ReadOnly Property Name As String
    ReadOnly Property Path As String
    ReadOnly Property Feature As IFeature
    ReadOnly Property ParameterDataType As Type
    ReadOnly Property ParameterType As ParameterType
    ReadOnly Property [NativeIdentifier] As Object
End Interface

''' <summary>
''' Kinds of parameter that an IParameterInfo can describe; Unknown is 0.
''' </summary>
Public Enum ParameterType
    Unknown
    LinearDimension
    AngularDimension
    InstanceCount
    SuppressionState
    CustomProperty
    SummaryInfo
    ReferencedConfigurationName
    ReferencedDocumentName
    Material
    Color
    Setting
    MassProperty
    Attribute
    Variable
End Enum

''' <summary>
''' Specific is 0, so it is the value that a new ConfigurationSpecificity field holds.
''' </summary>
Public Enum ConfigurationSpecificity
    Specific 'All parameter operations works only for a specific configuration.
    [Default]
    Generic
    Inherited
End Enum
