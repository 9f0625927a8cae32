Imports System.ComponentModel
''' <summary>
''' Provides members for enumerating and configuring features.
''' </summary>
Public Interface IFeature
    Inherits IParameterSource

    ''' <summary>
    ''' Gets the feature name.
    ''' </summary>
    ReadOnly Property Name As String


    ReadOnly Property Path As String

    ''' <summary>
    ''' Gets the type of this feature.
    ''' </summary>
    ReadOnly Property Type As FeatureType
    ''' <summary>
    ''' NoCutList (0) is the default value of this property type.
    ''' </summary>
    ReadOnly Property CutListItemType As CutListItemType
    ReadOnly Property ExcludeFromCutList As Boolean

    ''' <summary>
    ''' ParentFeature and ChildFeatures link features into a tree within one Document.
    ''' </summary>
    ReadOnly Property ParentFeature As IFeature

    ReadOnly Property Document As IDocument

    ReadOnly Property NativeIdentifier As Object

    ReadOnly Property ChildFeatures As IDictionary(Of String, IFeature)

    ReadOnly Property Parameters As IDictionary(Of String, IParameterInfo)

    ''' <summary>
    ''' Indicates if new parameters are allowed on this feature.
    ''' </summary>
    ReadOnly Property AllowsNewParameters As Boolean

    ''' <summary>
    ''' A new parameter needs both its info and a configuration. Check AllowsNewParameters
    ''' before calling this.
    ''' </summary>
    Function CreateParameter(ByVal parameterInfo As IParameterInfo, ByVal configuration As IConfiguration) As IParameter

    Function CreateParameterInfo(ByVal name As String) As IParameterInfo

    Function GetParameters() As IDictionary(Of String, IParameterInfo)

    Function Activate() As Boolean
End Interface

''' <summary>
''' NoCutList is 0, so an unset value means no cut list.
''' </summary>
Public Enum CutListItemType
    [NoCutList] = 0
    [ConfiguredBody] = 1
    [CutList] = 2
    [Weldment] = 3
    [SheetMetal] = 4
End Enum
