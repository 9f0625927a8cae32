' Represents one cut-list entry of a document as a feature whose only parameter is its instance
' count. GetParameters offers a single InstanceCount entry. CreateParameter turns that entry into
' a CutlistInstanceCount reader and hands any other type to the base class. ExcludeFromCutList
' reports the native feature's own flag.
Imports SWLib = SolidWorks.Interop.sldworks
Imports casLib = SolbeLia.Interfaces.Cad
Imports CadLib = SolbeLia.Cad
Namespace SolbeLia.SolidWorks.CadSession
Public Class CutListItem
    Inherits Feature

    Friend Sub New(parent As Document, feature As SWLib.Feature)
        MyBase.New(parent, feature)
    End Sub

    Friend Sub New(parent As Feature, feature As SWLib.Feature)
        MyBase.New(parent, feature)
    End Sub

#Region "properties"
    Public Overrides ReadOnly Property Type As Interfaces.Cad.FeatureType
        Get
            Return Interfaces.Cad.FeatureType.CutListItem
        End Get
    End Property

#End Region

#Region "Overrides"

    Public Overrides Function GetParameters() As System.Collections.Generic.IDictionary(Of String, Interfaces.Cad.IParameterInfo)
        ' The dictionary is built with one InstanceCount entry and wrapped read-only, so callers
        ' always see exactly that parameter and cannot add others.
        Return New SolbeLia.Library.ReadOnlyDictionary(Of String, Interfaces.Cad.IParameterInfo)(New Interfaces.Cad.ParameterInfoDictionary(Me) From {New CadLib.ParameterInfo(Me, Interfaces.Cad.ParameterType.InstanceCount)})

    End Function


    Public Overrides Function CreateParameter(parameterInfo As casLib.IParameterInfo, configuration As casLib.IConfiguration) As casLib.IParameter
        Select Case parameterInfo.ParameterType
            Case Is = Interfaces.Cad.ParameterType.InstanceCount
                Return New CutlistInstanceCount(parameterInfo, configuration)
            Case Else
                Return MyBase.CreateParameter(parameterInfo, configuration)
        End Select
    End Function

    Public Overrides ReadOnly Property ExcludeFromCutList As Boolean
        Get
            Return NativeFeature.ExcludeFromCutList
        End Get
    End Property


#End Region

End Class
End Namespace
