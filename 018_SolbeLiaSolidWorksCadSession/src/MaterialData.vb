' Describes a material feature by the parameters it offers and builds the parameter object behind
' each one. GetParameters lists parameter infos by type and name, and CreateParameter later turns
' one of those infos into a concrete parameter for a given configuration. The two methods must
' agree: each MassProperty name added in GetParameters needs a matching lower-cased Case in
' CreateParameter, or creation yields Nothing.
Imports SolbeLia.Cad
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Cad
Imports swFeature = SolidWorks.Interop.sldworks.Feature

Namespace SolbeLia.SolidWorks.CadSession

    ''' <summary>
    ''' Material data feature that exposes material, colour and mass-property parameters.
    ''' </summary>
    Public Class MaterialData
        Inherits Feature

#Region "Constructors"
        ''' <summary>
        ''' Builds the feature when it belongs directly to a document. All setup is left to the base
        ''' Feature.
        ''' </summary>
        Friend Sub New(ByVal parent As Document, ByVal nativeFeature As swFeature)
            MyBase.New(parent, nativeFeature)
        End Sub

        ''' <summary>
        ''' Builds the feature when it sits under another feature. All setup is left to the base
        ''' Feature.
        ''' </summary>
        Friend Sub New(ByVal parent As Feature, ByVal nativeFeature As swFeature)
            MyBase.New(parent, nativeFeature)
        End Sub
#End Region
#Region "Overrides"

        ''' <summary>
        ''' Material and Density are offered only for part documents. The remaining parameters are
        ''' offered for every document type.
        ''' </summary>
        Public Overrides Function GetParameters() As IDictionary(Of String, IParameterInfo)
            Dim result As New ParameterInfoDictionary(Me)

            ' The document type alone decides the list size. A part yields 10 entries (2 here plus
            ' the 8 below), and any other type yields 8.
            If (Me.Document.Type = DocumentType.Part) = True Then

                result.Add(New ParameterInfo(Me, ParameterType.Material))
                result.Add(New ParameterInfo(Me, ParameterType.MassProperty, "Density"))

            End If
            result.Add(New ParameterInfo(Me, ParameterType.Color))
            result.Add(New ParameterInfo(Me, ParameterType.MassProperty, "Mass"))
            result.Add(New ParameterInfo(Me, ParameterType.MassProperty, "MassInDocumentUnit"))
            result.Add(New ParameterInfo(Me, ParameterType.MassProperty, "OverrideMass"))
            result.Add(New ParameterInfo(Me, ParameterType.MassProperty, "SurfaceArea"))
            result.Add(New ParameterInfo(Me, ParameterType.MassProperty, "SurfaceAreaInDocumentUnit"))
            result.Add(New ParameterInfo(Me, ParameterType.MassProperty, "Volume"))
            result.Add(New ParameterInfo(Me, ParameterType.MassProperty, "VolumeInDocumentUnit"))

            ' The wrapper stops callers from adding or removing entries in the list they receive.
            Return New ReadOnlyDictionary(Of String, IParameterInfo)(result)
        End Function

        ''' <summary>
        ''' Text parameters match by lower-cased name, so "Mass" and "mass" map alike. Any other
        ''' unlisted name and any other parameter type give Nothing.
        ''' </summary>
        Public Overrides Function CreateParameter(ByVal paramInfo As IParameterInfo, ByVal paramConfiguration As IConfiguration) As IParameter

            ' Color and Material are decided by type alone. MassProperty also needs the name to
            ' pick the class and the unit flag.
            Select Case paramInfo.ParameterType

                Case ParameterType.Color
                    Return New Color(paramInfo, paramConfiguration)

                Case ParameterType.Material
                    Return New Material(paramInfo, paramConfiguration)

                Case ParameterType.MassProperty
                    Select Case paramInfo.Name.ToLowerInvariant()

                        Case "mass"
                            ' Plain names read in metric units. The InDocumentUnit variants pass
                            ' True to use the document's units.
                            Return New Mass(paramInfo, paramConfiguration, False)

                        ' OverrideMass has no InDocumentUnit name in GetParameters, so it is only
                        ' built with False.
                        Case "overridemass"
                            Return New OverrideMass(paramInfo, paramConfiguration, False)

                        Case "massindocumentunit"
                            Return New Mass(paramInfo, paramConfiguration, True)

                        Case "surfacearea"
                            Return New SurfaceArea(paramInfo, paramConfiguration, False)

                        Case "surfaceareaindocumentunit"
                            Return New SurfaceArea(paramInfo, paramConfiguration, True)

                        Case "volume"
                            Return New Volume(paramInfo, paramConfiguration, False)

                        Case "volumeindocumentunit"
                            Return New Volume(paramInfo, paramConfiguration, True)

                        ' Density takes no unit flag, unlike the other mass-property classes.
                        Case "density"
                            Return New Density(paramInfo, paramConfiguration)

                        ' An unknown mass-property name matches no Case here and falls through to
                        ' the Return Nothing after the outer Select.
                        Case Else

                    End Select

            End Select
            ' Reached for unlisted names and for any parameter type other than Color, Material or
            ' MassProperty, so callers must check for Nothing.
            Return Nothing

        End Function

        Public Overrides ReadOnly Property Type() As FeatureType
            Get
                ' The result is the same for every document type, whatever parameters
                ' GetParameters offers.
                Return FeatureType.Material
            End Get
        End Property

#End Region

    End Class

End Namespace
