' Supplies a cut-list item's instance count as a parameter value. The native feature is asked for
' its specific feature; when that is a body folder, its body count becomes the evaluated value,
' and otherwise an empty value is returned.
Imports SWLib = SolidWorks.Interop.sldworks
Imports casLib = SolbeLia.Interfaces.Cad
Imports CadLib = SolbeLia.Cad
Namespace SolbeLia.SolidWorks.CadSession
Public Class CutlistInstanceCount
    Inherits CadLib.Parameter

#Region "Constructor"
    Friend Sub New(info As casLib.IParameterInfo, configuration As casLib.IConfiguration)
        MyBase.New(info, configuration)
    End Sub
#End Region

#Region "Overriden Methods"

    Protected Overrides Function ReadValue() As Interfaces.Cad.ParameterValue

        Dim value As casLib.ParameterValue = casLib.ParameterValue.Empty

        Dim bodyFolder As SWLib.BodyFolder = TryCast(CType(Info.Feature, CutListItem).NativeFeature.GetSpecificFeature2(), SWLib.BodyFolder)
        If bodyFolder Is Nothing Then Return value

        value.EvaluatedValue = bodyFolder.GetBodyCount()
        Return value

    End Function


#End Region
End Class
End Namespace
