''' <summary>
''' The face a parameter description shows to the feature definitions of a data adapter and to
''' the document collection: its full name, and SolbeLia.Interfaces.IParameterInfo.
''' </summary>
Partial Public Class ParameterInfo
    Implements Interfaces.IParameterInfo

    Private _featureDefinition As FeatureDefinition

    Friend Sub New(ByVal info As Interfaces.IParameterInfo, ByVal parentFeature As FeatureDefinition)
        Me.New(parentFeature, info.Name, info.Type)
        _nativeIdentifier = info.NativeIdentifier
    End Sub

    Friend Sub New(ByVal parentFeature As FeatureDefinition, ByVal name As String, ByVal type As Interfaces.ParameterType)
        _featureDefinition = parentFeature
        _name = name
        _interfacesParameterType = type
    End Sub

    Private _interfacesParameterType As Interfaces.ParameterType

    ''' <summary>
    ''' The feature definition of a data adapter that holds this parameter.
    ''' </summary>
    Friend Property FeatureDefinition As FeatureDefinition
        Get
            Return _featureDefinition
        End Get
        Set(ByVal value As FeatureDefinition)
            _featureDefinition = value
        End Set
    End Property

    ''' <summary>
    ''' The parameter name followed by its feature names, e.g. "D1@Sketch1@Boss".
    ''' </summary>
    Public ReadOnly Property FullName As String Implements Interfaces.IParameterInfo.FullName
        Get
            If _feature Is Nothing AndAlso _featureDefinition IsNot Nothing Then
                Dim f As FeatureDefinition = _featureDefinition
                Dim result As String = _name
                While f IsNot Nothing
                    result &= "@" & f.Name
                    f = f.ParentFeature
                End While
                Return result
            End If
            Return Path
        End Get
    End Property

    Private ReadOnly Property IParameterInfo_Name As String Implements Interfaces.IParameterInfo.Name
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' The kind of parameter a data adapter reports.
    ''' </summary>
    Public ReadOnly Property Type As Interfaces.ParameterType Implements Interfaces.IParameterInfo.Type
        Get
            Return _interfacesParameterType
        End Get
    End Property

    Private ReadOnly Property IParameterInfo_NativeIdentifier As Object Implements Interfaces.IParameterInfo.NativeIdentifier
        Get
            Return _nativeIdentifier
        End Get
    End Property

    Private ReadOnly Property IParameterInfo_ParentFeature As Interfaces.IFeatureInfo Implements Interfaces.IParameterInfo.ParentFeature
        Get
            Return _featureDefinition
        End Get
    End Property

    Private ReadOnly Property IParameterInfo_IsConfigurationSpecific As Boolean Implements Interfaces.IParameterInfo.IsConfigurationSpecific
        Get
            Return False
        End Get
    End Property
End Class
