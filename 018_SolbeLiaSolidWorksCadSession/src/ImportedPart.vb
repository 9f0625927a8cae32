' Wraps a native SolidWorks feature as an imported part; FeatureTypeConverter maps the native name
' "Stock" to this type. All behaviour except the reported Type comes from
' ExternalReferenceFeature, and both constructors forward the owner and native feature unchanged.
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Cad
Imports swFeature = SolidWorks.Interop.sldworks.Feature

Namespace SolbeLia.SolidWorks.CadSession

    Public Class ImportedPart
        Inherits ExternalReferenceFeature

#Region "Constructor(s)"
        Friend Sub New(ByVal parentDocument As Document, ByVal nativeFeature As swFeature)

            MyBase.New(parentDocument, nativeFeature)

        End Sub

        Friend Sub New(ByVal parentFeature As Feature, ByVal nativeFeature As swFeature)

            MyBase.New(parentFeature, nativeFeature)

        End Sub
#End Region
#Region "Overrides"
        Public Overrides ReadOnly Property Type() As Interfaces.Cad.FeatureType
            Get
                Return FeatureType.ImportedPart
            End Get
        End Property
#End Region

    End Class

End Namespace
