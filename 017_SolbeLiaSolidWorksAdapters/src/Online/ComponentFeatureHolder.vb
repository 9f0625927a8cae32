' Exposes a component feature's referenced document path and referenced configuration as two
' string parameters. GetParameterValue reads both from a Component2 that the private Component
' property resolves and caches. It tries the feature itself first and, in an assembly only, falls
' back to the parent document holder's lookup.
Option Explicit On
Option Strict On

Imports SwApp = SolidWorks.Interop.sldworks
Imports swconst = SolidWorks.Interop.swconst
Imports System.Diagnostics.CodeAnalysis
Imports System.Diagnostics
Imports SolbeLia.Interfaces

Namespace Online

    ''' <summary>
    ''' Provides methods to access generic Feature Parameters.
    ''' </summary>
    Public Class ComponentFeatureHolder
        Inherits OnlineFeatureHolder

        ''' <summary>
        ''' Cached resolved component. It stays Nothing while resolution fails, so resolution is
        ''' retried on each access.
        ''' </summary>
        Private _component As SwApp.Component2

        Friend Sub New(ByVal key As IFeatureInfo, ByVal parentDocument As DocumentHolder, ByVal parentFeature As FeatureHolder, ByVal feature As SwApp.Feature)
            MyBase.New(key, parentDocument, parentFeature, feature)
        End Sub

        Public Overrides Function GetParameters() As ParameterInfoCollection
            GetParameters = New ParameterInfoCollection
            ' GetParameterValue matches on the first argument. The second is built from the
            ' feature name, e.g. ReferencedDocument@Part1-1.
            GetParameters.Add(New ParameterInfo("ReferencedDocumentName", "ReferencedDocument@" & Feature.Name, ParameterType.[String], Nothing, Nothing, False))
            GetParameters.Add(New ParameterInfo("ReferencedConfigurationName", "ReferencedConfiguration@" & Feature.Name, ParameterType.[String], Nothing, Nothing, False))
        End Function

        Public Overrides Function GetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo) As ParameterValue

            GetParameterValue = ParameterValue.Empty

            Dim component As SwApp.Component2 = Me.Component

            ' Without a resolvable component both parameters read as Empty, and any unrecognized
            ' parameter name also returns Empty.
            If component Is Nothing Then Exit Function

            Select Case parameter.Name
                Case "ReferencedConfigurationName"
                    GetParameterValue.EvaluatedValue = component.ReferencedConfiguration
                Case "ReferencedDocumentName"
                    Dim referencedDocumentPath As String = component.GetPathName
                    ' An empty stored path falls back to the path of the loaded model, if one is
                    ' loaded; otherwise the empty path is returned.
                    If String.IsNullOrEmpty(referencedDocumentPath) Then
                        Dim referencedModel As SwApp.ModelDoc2 = CType(component.GetModelDoc, SwApp.ModelDoc2)
                        If referencedModel IsNot Nothing Then
                            referencedDocumentPath = referencedModel.GetPathName
                        End If
                    End If
                    GetParameterValue.EvaluatedValue = referencedDocumentPath
            End Select

            ' Debug.Print output appears only in builds with DEBUG defined.
            Debug.Print(String.Format("*** GetParemeterValue {0}@{1} = {2} ***", parameter.Name, ParentDocument.FileName, GetParameterValue.ToString))

        End Function

        ''' <summary>
        ''' Retrieves the features that can be replaced by the ObveVik features. Optional.
        ''' </summary>
        ''' <returns>An array of <see cref="IFeatureInfo" /> objects containing information about the available features.</returns>
        Public Overrides Function GetFeatures() As FeatureInfoCollection
            Return New FeatureInfoCollection()
        End Function

        Private ReadOnly Property Component() As SwApp.Component2
            Get
                If _component Is Nothing Then
                    ' The feature's specific object is tried first; the document-holder lookup
                    ' runs only when this yields Nothing.
                    _component = CType(Feature.GetSpecificFeature2, SwApp.Component2)
                    If _component Is Nothing Then
                        Dim swDocument As SwApp.ModelDoc2 = DirectCast(ParentDocument, OnlineDocumentHolder).Document
                        If swDocument IsNot Nothing Then
                            Dim swDocType As swconst.swDocumentTypes_e = CType(swDocument.GetType, swconst.swDocumentTypes_e)
                            ' In a part or drawing the component stays unresolved.
                            If swDocType = swconst.swDocumentTypes_e.swDocASSEMBLY Then
                                _component = CType(ParentDocument, OnlineDocumentHolder).GetComponentRepresentedBy(Me)
                                Debug.Print(String.Format("*** Finished getting componentof {0}@{1} ***", Info.Name, ParentDocument.FileName))
                            End If
                        End If

                    End If
                End If
                Return _component
            End Get
        End Property

    End Class

End Namespace
