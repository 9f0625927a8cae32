Imports swFeature = SolidWorks.Interop.sldworks.Feature

Namespace SolbeLia.SolidWorks.CadSession

    ''' <summary>
    ''' The feature that carries the document's attribute data (the context's attribute definition), or
    ''' the origin feature it falls back to.
    ''' </summary>
    Public Class Attributes
        Inherits Feature

        Friend Sub New(ByVal parentDocument As Document, ByVal nativeFeature As swFeature)
            MyBase.New(parentDocument, nativeFeature)
        End Sub

        Friend Sub New(ByVal parentFeature As Feature, ByVal nativeFeature As swFeature)
            MyBase.New(parentFeature, nativeFeature)
        End Sub

        Public Overrides ReadOnly Property Type() As Interfaces.Cad.FeatureType
            Get
                Return Interfaces.Cad.FeatureType.Attributes
            End Get
        End Property

    End Class

End Namespace
