' Base for features that point at another document. Subclasses inherit one parameter,
' "ReferencedDocumentName", which CreateParameter turns into a FeatureReferencedDocumentParameter.
' Every other parameter type yields Nothing, so such features expose nothing else through this
' path.
Imports SWLib = SolidWorks.Interop.sldworks
Imports casLib = SolbeLia.Interfaces.Cad
Imports CadLib = SolbeLia.Cad
Namespace SolbeLia.SolidWorks.CadSession
Public MustInherit Class ExternalReferenceFeature
    Inherits Feature


    Friend Sub New(parentDocument As Document, feature As SWLib.Feature)
        MyBase.New(parentDocument, feature)
    End Sub

    Friend Sub New(parentFeature As Feature, feature As SWLib.Feature)
        MyBase.New(parentFeature, feature)
    End Sub

    Public Overrides Function GetParameters() As System.Collections.Generic.IDictionary(Of String, Interfaces.Cad.IParameterInfo)
        ' The key matches the parameter type's name, and a new dictionary is built on each call.
        Return New Dictionary(Of String, casLib.IParameterInfo) From {
            {"ReferencedDocumentName", New CadLib.ParameterInfo(Me, Interfaces.Cad.ParameterType.ReferencedDocumentName)}
        }
    End Function


    Public Overrides Function CreateParameter(parameterInfo As casLib.IParameterInfo, configuration As casLib.IConfiguration) As casLib.IParameter
        Select Case parameterInfo.ParameterType
            Case Is = Interfaces.Cad.ParameterType.ReferencedDocumentName
                Return New FeatureReferencedDocumentParameter(parameterInfo, configuration)
            Case Else
                Return Nothing
        End Select
    End Function
End Class
End Namespace
