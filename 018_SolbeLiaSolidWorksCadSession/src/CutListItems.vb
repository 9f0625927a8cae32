' Represents the container that groups a document's cut-list entries. It reports the CutListItems
' feature type and returns the fixed name "Cut List Items" from GetName, whatever the native
' feature is called.
Imports SWLib = SolidWorks.Interop.sldworks
Imports casLib = SolbeLia.Interfaces.Cad
Imports CadLib = SolbeLia.Cad
Namespace SolbeLia.SolidWorks.CadSession
Public Class CutListItems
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
            Return Interfaces.Cad.FeatureType.CutListItems
        End Get
    End Property
#End Region

#Region "Overriden Methods"

    Protected Overrides Function GetName() As String
        Return "Cut List Items"
    End Function

#End Region
End Class
End Namespace
