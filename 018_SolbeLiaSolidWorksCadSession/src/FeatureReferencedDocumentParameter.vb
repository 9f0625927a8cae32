' Reads the path of the document that an external-reference feature points at. ReadValue asks the
' native feature to list its external file references and returns the first model path as the
' evaluated value; writing is left to the base class.
Imports SWLib = SolidWorks.Interop.sldworks
Imports casLib = SolbeLia.Interfaces.Cad
Imports CadLib = SolbeLia.Cad
Namespace SolbeLia.SolidWorks.CadSession
Public Class FeatureReferencedDocumentParameter
    Inherits CadLib.Parameter

    Friend Sub New(info As casLib.IParameterInfo, configuration As casLib.IConfiguration)
        MyBase.New(info, configuration)
    End Sub

    Protected Overrides Function ReadValue() As Interfaces.Cad.ParameterValue

        Dim modelPathNames As Object = Nothing
        Dim componentPathNames As Object = Nothing
        Dim features As Object = Nothing
        Dim dataTypes As Object = Nothing
        Dim statuses As Object = Nothing
        Dim refEntities As Object = Nothing
        Dim featComps As Object = Nothing
        Dim configOption As Integer
        Dim configName As String = String.Empty

        ' Only the model path list is used; the other out arrays and the configuration option and
        ' name are filled but ignored.
        CType(Info.Feature, ExternalReferenceFeature).NativeFeature.ListExternalFileReferences2(
            modelPathNames,
            componentPathNames,
            features,
            dataTypes,
            statuses,
            refEntities,
            featComps,
            configOption,
            configName)

        ' Only the first path is kept, so a feature with several references reports just one, and
        ' the call expects at least one path to be listed.
        Dim referencedDocument As String = (CType(modelPathNames, String())).First()
        Return New casLib.ParameterValue() With {.EvaluatedValue = referencedDocument}

    End Function

    Protected Overrides Sub WriteValue(value As Interfaces.Cad.ParameterValue)
        MyBase.WriteValue(value)
    End Sub

End Class
End Namespace
