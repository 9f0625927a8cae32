' Supplies the holder used for material features. It adds no state of its own, and each override
' forwards its arguments to FeatureHolder and returns that result. Reads, writes and parameter
' listing therefore behave exactly as in the base class.
Imports SolbeLia.Interfaces
Imports SolbeLia.Library.Diagnostics

Namespace Offline
''' <summary>
''' Passes get, set and parameter listing to FeatureHolder unchanged. CreateFeatureHolder uses it
''' for ObveVikMaterialData features.
''' </summary>
Public Class MaterialFeatureHolder
    Inherits FeatureHolder


    ''' <summary>
    ''' The constructor is Friend, so only code in this assembly, such as CreateFeatureHolder,
    ''' builds one. The document and parent feature are handed straight to the base constructor.
    ''' </summary>
    Friend Sub New(ByVal info As IFeatureInfo, _
                   ByVal parentDocument As DocumentHolder, _
                   ByVal parentFeature As FeatureHolder)
        MyBase.New(info, parentDocument, parentFeature)
    End Sub


    Public Overrides Function GetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo) As ParameterValue
        Return MyBase.GetParameterValue(parameter, configuration)
    End Function

    Public Overrides Function SetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo, ByVal newValue As ParameterValue) As Boolean
        Return MyBase.SetParameterValue(parameter, configuration, newValue)
    End Function

    Public Overrides Function GetParameters() As Interfaces.ParameterInfoCollection
        Return MyBase.GetParameters()

    End Function

End Class
End Namespace
