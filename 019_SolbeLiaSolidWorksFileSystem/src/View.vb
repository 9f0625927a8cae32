' Represents a drawing view as a child of another feature and exposes two parameters: the
' referenced configuration name and the referenced document name. GetParameters lists their infos,
' and CreateParameter builds the matching parameter object for an info of either type.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.swdocumentmgr
Imports SolbeLia.Library
Imports SolbeLia.Cad

Public Class View
    Inherits Feature
    Private _view As Global.SolidWorks.Interop.swdocumentmgr.ISwDMView

    ''' <summary>
    ''' The parent here is a feature, not a Document as in Sheet.
    ''' </summary>
    Friend Sub New(parentFeature As IFeature, view As ISwDMView)
        MyBase.New(parentFeature)
        _view = view
    End Sub

    Friend ReadOnly Property NativeView As Global.SolidWorks.Interop.swdocumentmgr.ISwDMView
        Get
            Return _view
        End Get
    End Property

    Public Overrides ReadOnly Property Type As FeatureType
        Get
            Return FeatureType.View
        End Get
    End Property


    Public Overrides Function GetParameters() As IDictionary(Of String, IParameterInfo)
        ' Each info is added without an explicit key, so the key comes from
        ' ParameterInfoDictionary's single-argument Add.
        Dim dict = New ParameterInfoDictionary(Me) From {
            New ParameterInfo(Me, ParameterType.ReferencedConfigurationName),
            New ParameterInfo(Me, ParameterType.ReferencedDocumentName)
        }
        Return New ReadOnlyDictionary(Of String, IParameterInfo)(dict)
    End Function

    Public Overrides Function CreateParameter(parameterInfo As IParameterInfo, configuration As IConfiguration) As IParameter
        Dim param As IParameter

        Select Case parameterInfo.ParameterType
            Case ParameterType.ReferencedConfigurationName
                param = New ReferencedConfigurationName(parameterInfo, configuration)
            Case ParameterType.ReferencedDocumentName
                param = New ReferencedDocumentName(parameterInfo, configuration)
            ' Any other parameter type yields Nothing, so callers have to check the result before
            ' using it.
            Case Else
                param = Nothing
        End Select

        Return param
    End Function

End Class
