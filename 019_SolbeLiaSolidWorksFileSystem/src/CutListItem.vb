Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.swdocumentmgr

''' <summary>
''' One cut-list item of a part, named as the Document Manager names it. Its custom properties
''' are a CustomProperties child feature.
''' </summary>
Public Class CutListItem
    Inherits Feature

    Private ReadOnly _item As ISwDMCutListItem4

    Friend Sub New(parent As Document, item As ISwDMCutListItem4)
        MyBase.New(parent)
        _item = item
    End Sub

    Friend Sub New(parent As Feature, item As ISwDMCutListItem4)
        MyBase.New(parent)
        _item = item
    End Sub

    Friend ReadOnly Property Item As ISwDMCutListItem4
        Get
            Return _item
        End Get
    End Property

    Public Overrides ReadOnly Property Type As FeatureType
        Get
            Return FeatureType.CutListItem
        End Get
    End Property

    Protected Overrides Function GetName() As String
        Return _item.Name
    End Function

    Public Overrides ReadOnly Property ExcludeFromCutList As Boolean
        Get
            Return _item.ExcludeFromCutlist = swDMCutListExclusionStatus_e.swDMCutListStatus_Excluded
        End Get
    End Property

End Class
