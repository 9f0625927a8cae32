' Provides the factory that picks a FeatureHolder subclass for a feature. CreateFeatureHolder
' first walks the feature's parent chain up to its document to build a key, and writes that key to
' the trace. It then switches on the feature type: custom properties, material and summary info
' each get their own holder, a component returns Nothing, and any other type becomes a
' BodyFeatureHolder. The class itself only forwards its constructor to FeatureHolder.
Imports SolbeLia.Interfaces
Imports SolbeLia.Library.Diagnostics
Imports System.Text


Namespace Offline
''' <summary>
''' Holds feature information.  Base feature holder.
''' </summary>
Public Class OfflineFeatureHolder
    Inherits FeatureHolder

    Friend Sub New(ByVal info As IFeatureInfo, _
                   ByVal parentDocument As DocumentHolder, _
                   ByVal parentFeature As FeatureHolder)
        MyBase.New(info, parentDocument, parentFeature)
    End Sub

    ''' <summary>
    ''' Maps a feature type to its holder class. Component, Block, AllFacesFromConfig and Project
    ''' yield Nothing; every other type gets a BodyFeatureHolder.
    ''' </summary>
    Friend Overloads Shared Function CreateFeatureHolder(ByVal featureInfo As SolbeLia.Interfaces.IFeatureInfo, _
                                                         ByVal parentDocument As DocumentHolder, _
                                                         ByVal parentFeature As FeatureHolder) As FeatureHolder

        ' The key is used only in the trace message below and has no effect on which holder is
        ' returned.
        Dim featureKey As New StringBuilder()
        Dim tempFeature As IFeatureInfo = featureInfo

        While True
            featureKey.Append(tempFeature.Name)
            featureKey.Append("@")

            If tempFeature.ParentFeature Is Nothing Then
                featureKey.Append(tempFeature.ParentDocument.FileName)
                Exit While
            End If

            featureKey.Append(tempFeature.ParentFeature.Name)
            tempFeature = tempFeature.ParentFeature
        End While

        StructuredTraceSource.Instance.TraceInformation(String.Format("Creating FeatureInfo for {0} ""{1}""", _
                                                        featureInfo.Type, featureKey))

        Select Case featureInfo.Type
            Case FeatureType.CustomProperties
                Return New PropertiesFeatureHolder(featureInfo, _
                                                   parentDocument, _
                                                   parentFeature)
            Case FeatureType.Material
                Return New MaterialFeatureHolder(featureInfo, _
                                                 parentDocument, _
                                                 parentFeature)
            Case FeatureType.SummaryInfo
                Return New SummaryInfoFeatureHolder(featureInfo, _
                                                    parentDocument, _
                                                    parentFeature)
            ' Callers create ComponentFeatureHolder themselves, because it needs the component
            ' object.
            Case FeatureType.Component
                ' Callers must check for Nothing here before using the result.
                Return Nothing

            Case Else
                ' Regular solid/sheet body
                Return New BodyFeatureHolder(featureInfo, _
                                             parentDocument, _
                                             parentFeature)
        End Select

    End Function

End Class
End Namespace
