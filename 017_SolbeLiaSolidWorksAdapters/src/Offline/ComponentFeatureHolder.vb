' Exposes an assembly component offline as a feature with two string parameters, the referenced
' document name and the referenced configuration name. Both are copied once from the SwDocumentMgr
' component when the holder is built. GetParameters advertises the two parameters, and
' GetParameterValue answers them from the stored copies, so reading them needs no open document.
Imports SolbeLia.Interfaces
Imports SolbeLia.Library.Diagnostics

Namespace Offline
''' <summary>
''' Suitable only for use offline because the referenced component (body) is only
'''  known when the assembly is being built.
''' </summary>
Public Class ComponentFeatureHolder
    Inherits FeatureHolder

    Private _referencedConfigurationName As String
    Private _referencedDocumentName As String

    Friend Sub New(ByVal info As IFeatureInfo, _
                   ByVal parentDocument As DocumentHolder, _
                   ByVal parentFeature As FeatureHolder, _
                   ByVal referencedComponent As SwDocumentMgr.SwDMComponent5)
        MyBase.New(info, parentDocument, parentFeature)

        ' With no component given, both names stay Nothing, and GetParameterValue returns Nothing
        ' for them.
        If Not referencedComponent Is Nothing Then
            _referencedConfigurationName = referencedComponent.ConfigurationName
            ' Only the file name is kept, so a component at dir\Part1.SLDPRT is reported as
            ' Part1.SLDPRT.
            _referencedDocumentName = System.IO.Path.GetFileName(referencedComponent.PathName)
        End If

    End Sub

    Public Overrides Function GetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo) As ParameterValue
        Dim rc As ParameterValue = ParameterValue.Empty

        ' The parameter name must match exactly; any other name returns ParameterValue.Empty
        ' unchanged.
        Select Case parameter.Name
            Case "ReferencedConfigurationName"
                rc.EvaluatedValue = _referencedConfigurationName

            Case "ReferencedDocumentName"
                rc.EvaluatedValue = _referencedDocumentName

        End Select

        Return rc
    End Function


    Public Overrides Function GetParameters() As Interfaces.ParameterInfoCollection
        Dim parameters As New ParameterInfoCollection

        Dim referencedDocument As New ParameterInfo("ReferencedDocumentName", "ReferencedDocument@" & Me.Info.Name, ParameterType.String, Nothing, Nothing, False)

        parameters.Add(referencedDocument)

        Dim referencedConfiguration As New ParameterInfo("ReferencedConfigurationName", "ReferencedConfiguration@" & Me.Info.Name, ParameterType.String, Nothing, Nothing, False)

        parameters.Add(referencedConfiguration)

        Return parameters

    End Function


End Class
End Namespace
