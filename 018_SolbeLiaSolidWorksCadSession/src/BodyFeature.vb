Imports swFeature = SolidWorks.Interop.sldworks.Feature

Namespace SolbeLia.SolidWorks.CadSession

    ''' <summary>
    ''' A body feature of the model (an extrusion, a cut, a weldment member). It offers no parameters.
    ''' </summary>
    Public Class BodyFeature
        Inherits Feature

        Friend Sub New(ByVal parentDocument As Document, ByVal nativeFeature As swFeature)
            MyBase.New(parentDocument, nativeFeature)
        End Sub

        Friend Sub New(ByVal parentFeature As Feature, ByVal nativeFeature As swFeature)
            MyBase.New(parentFeature, nativeFeature)
        End Sub

        Public Overrides ReadOnly Property Type() As Interfaces.Cad.FeatureType
            Get
                Return Interfaces.Cad.FeatureType.BodyFeature
            End Get
        End Property

    End Class

End Namespace
