' Wraps a drawing view feature so that it appears as a feature with two parameters: the
' configuration and the document the view references. GetParameters lists those two infos,
' CreateParameter turns each info into its matching parameter class by ParameterType, and
' NativeView gives typed access to the SolidWorks view behind the wrapped feature.
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports IParameter = SolbeLia.Interfaces.Cad.IParameter
Imports IParameterInfo = SolbeLia.Interfaces.Cad.IParameterInfo
Imports FeatureType = SolbeLia.Interfaces.Cad.FeatureType
Imports ParameterInfo = SolbeLia.Cad.ParameterInfo
Imports ParameterType = SolbeLia.Interfaces.Cad.ParameterType

Namespace SolbeLia.SolidWorks.CadSession
    <CLSCompliant(False)>
    Public Class View : Inherits Feature
        ''' <summary>
        ''' Unlike SummaryInfo, a view's parent is another feature, and a native feature is passed
        ''' to the base, which NativeView later reads.
        ''' </summary>
        Friend Sub New(parent As Feature, feature As Global.SolidWorks.Interop.sldworks.Feature)
            MyBase.New(parent, feature)
        End Sub

        Public Overrides ReadOnly Property Type As FeatureType
            Get
                Return FeatureType.View
            End Get
        End Property

        ''' <summary>
        ''' A view exposes only the configuration and the document it references.
        ''' </summary>
        Public Overrides Function GetParameters() As IDictionary(Of String, IParameterInfo)
            ' These infos carry no name, so CreateParameter tells them apart only by
            ' ParameterType.
            Return New ReadOnlyDictionary(Of String, IParameterInfo)(New ParameterInfoDictionary(Me) From {
                New ParameterInfo(Me, ParameterType.ReferencedConfigurationName),
                New ParameterInfo(Me, ParameterType.ReferencedDocumentName)
            })
        End Function

        ''' <summary>
        ''' For an info of ParameterType.ReferencedDocumentName this returns a
        ''' ReferencedDocumentName, so callers passing any other info must be ready for Nothing.
        ''' </summary>
        Public Overrides Function CreateParameter(parameterInfo As IParameterInfo, configuration As IConfiguration) As IParameter
            Dim result As IParameter
            Select Case parameterInfo.ParameterType
                Case ParameterType.ReferencedConfigurationName
                    result = New ReferencedConfigurationName(parameterInfo, configuration)
                Case ParameterType.ReferencedDocumentName
                    result = New ReferencedDocumentName(parameterInfo, configuration)
                ' Any other parameter type yields Nothing.
                Case Else
                    result = Nothing
            End Select

            Return result
        End Function

        ''' <summary>
        ''' The native view is fetched again on every access and is not cached.
        ''' </summary>
        Public ReadOnly Property NativeView As Global.SolidWorks.Interop.sldworks.View
            Get
                ' GetSpecificFeature2 returns the view object; CType throws if the wrapped feature
                ' is not a view.
                Return CType(MyBase.NativeFeature.GetSpecificFeature2, Global.SolidWorks.Interop.sldworks.View)
            End Get
        End Property
    End Class
End Namespace
