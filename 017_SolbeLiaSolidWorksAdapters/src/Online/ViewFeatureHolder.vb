' Exposes a drawing view feature's referenced document path and referenced configuration as two
' string parameters. Both are read on each call from the SolidWorks View behind the feature, which
' the View property fetches afresh every time instead of caching.
Option Explicit On
Option Strict On

Imports SwApp = SolidWorks.Interop.sldworks
Imports SolbeLia.Interfaces
Imports swconst = SolidWorks.Interop.swconst

Namespace Online

    ''' <summary>
    ''' Provides methods to access generic Feature Parameters.
    ''' </summary>
    Public Class ViewFeatureHolder

        Inherits OnlineFeatureHolder

        Friend Sub New(ByVal key As IFeatureInfo, ByVal parentDocument As DocumentHolder, ByVal parentFeature As FeatureHolder, ByVal feature As SwApp.Feature)
            MyBase.New(key, parentDocument, parentFeature, feature)
        End Sub

        Public Overrides Function GetParameters() As ParameterInfoCollection
            GetParameters = New ParameterInfoCollection
            ' Identifiers combine a fixed prefix with the feature name, e.g.
            ' ReferencedConfiguration@Drawing View1, while lookups use the first argument.
            GetParameters.Add(New ParameterInfo("ReferencedDocumentName", "ReferencedDocument@" & Feature.Name, ParameterType.[String], Nothing, Nothing, False))
            GetParameters.Add(New ParameterInfo("ReferencedConfigurationName", "ReferencedConfiguration@" & Feature.Name, ParameterType.[String], Nothing, Nothing, False))
        End Function

        Public Overrides Function GetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo) As ParameterValue
            ' Unknown parameter names, and a view whose referenced document is not available,
            ' return Empty. The configuration argument does not affect the result.
            Dim value As ParameterValue = ParameterValue.Empty

            Dim referencedDocument As SwApp.ModelDoc2
            Select Case parameter.Name
                Case "ReferencedConfigurationName"
                    value.EvaluatedValue = View.ReferencedConfiguration
                Case "ReferencedDocumentName"
                    referencedDocument = View.ReferencedDocument
                    If referencedDocument IsNot Nothing Then
                        value.EvaluatedValue = referencedDocument.GetPathName
                    End If
            End Select

            Return value
        End Function

        ''' <summary>
        ''' Retrieves the features that can be replaced by the ObveVik features. Optional.
        ''' </summary>
        ''' <returns>An array of <see cref="IFeatureInfo" /> objects containing information about the available features.</returns>
        Public Overrides Function GetFeatures() As FeatureInfoCollection
            Return New FeatureInfoCollection()
        End Function

        ''' <summary>
        ''' The feature's specific object must be a drawing view. It is fetched on every access, so
        ''' reads reflect the view's current references.
        ''' </summary>
        Friend ReadOnly Property View() As SwApp.View
            Get
                Return CType(Feature.GetSpecificFeature2, SwApp.View)
            End Get
        End Property

    End Class

End Namespace
