' Builds Feature selection records for several kinds of SolidWorks tree items, all read as
' SW.Feature. The referenced model is taken from the model document. If the feature belongs to an
' assembly component, the component's name and reference are added, and the feature name is
' qualified with the component's select-by-ID string. As in the other filters, an IsValid mismatch
' yields Nothing.
Imports System.Diagnostics.CodeAnalysis
Imports SolbeLia.Interfaces.Cad
Imports SW = SolidWorks.Interop.sldworks
Imports SwConst = SolidWorks.Interop.swconst
Namespace SolbeLia.SolidWorks.CadSession
    ''' <summary>
    ''' Creates selection infos for SolidWorks features.
    ''' </summary>
    Friend Class FeatureSelectionFilter
        Inherits SelectionFilterDefinition
        ''' <summary>
        ''' Body features, sketches, mates, feature folders, component patterns and coordinate
        ''' systems are all accepted. CreateSelectionInfo casts each of them to SW.Feature.
        ''' </summary>
        Public Sub New()
            MyBase.New(SelectionType.Feature)
            ValidSourceTypes.Add(SwConst.swSelectType_e.swSelBODYFEATURES)
            ValidSourceTypes.Add(SwConst.swSelectType_e.swSelSKETCHES)
            ValidSourceTypes.Add(SwConst.swSelectType_e.swSelMATES)
            ValidSourceTypes.Add(SwConst.swSelectType_e.swSelFTRFOLDER)
            ValidSourceTypes.Add(SwConst.swSelectType_e.swSelCOMPPATTERN)
            ValidSourceTypes.Add(SwConst.swSelectType_e.swSelCOORDSYS)
        End Sub
        Friend Overrides Function CreateSelectionInfo(ByVal selectionFilter As SelectionType, ByVal params As SelectionParameters) As ISelectionInfo
            If Not IsValid(selectionFilter, params.SwSelectionType) Then
                Return Nothing
            End If
            Dim componentName As String = String.Empty
            Dim componentPurePath As String = String.Empty
            Dim name As String = String.Empty
            Dim relativeName As String = String.Empty
            Dim matlName As String = String.Empty
            Dim nativeId As String = String.Empty
            Dim referencedModel = String.Empty
            If Not params.NativeIdentifier Is Nothing Then
                nativeId = params.NativeIdentifier.ToString()
            End If
            referencedModel = GetModelName(params.ModelDoc)
            Dim type = SelectionType.Feature
            Dim feature = DirectCast(params.SelectedObject, SW.Feature)
            ' The shared Equals is True when no component was passed, which means a feature at the
            ' document's top level that needs only its own name.
            If (Equals(params.SelectedObjectsComponent, Nothing)) Then
                relativeName = feature.Name
            Else
                componentName = params.SelectedObjectsComponent.Name2
                componentPurePath = params.SelectedObjectsComponent.ComponentReference
                ' For example, a feature "Sketch1" under a component whose select-by-ID string is
                ' "Part1-1@Assem1" gives "Sketch1@Part1-1@Assem1".
                relativeName = $"{feature.Name}@{params.SelectedObjectsComponent.GetSelectByIDString()}"
            End If
            matlName =String.Empty
            ' This uses the same argument layout as the other filters, with matlName passed twice
            ' and the scale slot left empty.
            Return New SelectionInfo(type, referencedModel, componentName, matlName, relativeName, nativeId, matlName, String.Empty, componentPurePath, Nothing)
        End Function
    End Class
End Namespace
