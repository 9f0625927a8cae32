' Exposes a CAD feature's parameters and its child features as collections.
Namespace Cad
Public Interface IFeature


    Function Parameters() As ParameterInfoCollection

    Function GetChildFeatures() As FeatureInfoCollection


End Interface
End Namespace
