Imports SolbeLia.Interfaces.Cad

''' <summary>
''' The folder feature of a part's cut list; its items are read by Document.ReadFeatures.
''' </summary>
Public Class CutListItems
    Inherits Feature

    Friend Sub New(parent As Document)
        MyBase.New(parent)
    End Sub

    Friend Sub New(parent As Feature)
        MyBase.New(parent)
    End Sub

    Public Overrides ReadOnly Property Type As FeatureType
        Get
            Return FeatureType.CutListItems
        End Get
    End Property

    Protected Overrides Function GetName() As String
        Return "Cut List Items"
    End Function

End Class
