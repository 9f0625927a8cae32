' Builds a DrawingView selection record from a selected SolidWorks drawing view, adding the name
' of the model the view shows and the view's scale. The constructor accepts only
' swSelDRAWINGVIEWS. CreateSelectionInfo returns Nothing unless the inherited IsValid check
' passes.
Imports SolbeLia.Interfaces.Cad
Imports SW = SolidWorks.Interop.sldworks
Imports SwConst = SolidWorks.Interop.swconst
Namespace SolbeLia.SolidWorks.CadSession
    Class DrawingViewSelectionFilter
        Inherits SelectionFilterDefinition
        Public Sub New()
            MyBase.New(SelectionType.DrawingView)
            ValidSourceTypes.Add(SwConst.swSelectType_e.swSelDRAWINGVIEWS)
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
            Dim type = SelectionType.DrawingView
            ' The referenced model name comes from the SelectedObjectsDrawingView parameter, not
            ' from the selected object, so that parameter must be set for view selections.
            referencedModel = params.SelectedObjectsDrawingView.GetReferencedModelName()
            Dim view = DirectCast(params.SelectedObject, SW.View)
            relativeName = view.Name
            matlName = String.Empty
            Dim scale = view.ScaleDecimal
            ' CStr formats the scale using the current culture. For example, a ScaleDecimal of 0.5
            ' becomes "0.5", or "0,5" under a comma-decimal culture. That text goes in the slot
            ' that other filters leave empty.
            Return New SelectionInfo(type, referencedModel, componentName, matlName, relativeName, nativeId, matlName, CStr(scale), componentPurePath, Nothing)
        End Function
    End Class
End Namespace
